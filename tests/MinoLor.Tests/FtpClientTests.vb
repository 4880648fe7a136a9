''' <summary>
''' FtpClient against the update server's stand-in (the test command starts it on 127.0.0.1:2121
''' and names its folder in QUARAREX_FTP_ROOT). Each test works in a folder of its own there.
''' </summary>
Public Class FtpClientTests
    ''' <summary>
    ''' xUnit builds a new instance of the class for every test, so each test gets its own hex GUID
    ''' and with it its own folder on the server. Deletions and downloads in one test never touch
    ''' another test's files.
    ''' </summary>
    Private ReadOnly _name As String = Guid.NewGuid().ToString("N")
    Private ReadOnly _remote As String = "ftp://127.0.0.1:2121/" & _name
    ''' <summary>
    ''' ContentPath is the same URL as _remote. DownloadContent and DeleteContent therefore work on
    ''' the same tree that the other calls reach through _remote.
    ''' </summary>
    Private ReadOnly _client As New FtpClient With {.Username = "<FTP_USERNAME>", .Password = "<FTP_PASSWORD>", .ContentPath = "ftp://127.0.0.1:2121/" & _name}
    ''' <summary>
    ''' Each test's downloads land in an empty local temp folder.
    ''' </summary>
    Private ReadOnly _local As String = NewFolder()

    Public Sub New()
        ' The tree is written straight into the server's folder on disk before any FTP call. If
        ' QUARAREX_FTP_ROOT is unset, GetEnvironmentVariable returns Nothing and Path.Combine
        ' throws ArgumentNullException.
        Dim root = Path.Combine(Environment.GetEnvironmentVariable("QUARAREX_FTP_ROOT"), _name)
        Directory.CreateDirectory(Path.Combine(root, "sub", "deeper"))
        ' The text is 3000 ASCII characters, written as UTF-8 without a byte order mark, so the
        ' file is exactly 3000 bytes. The listing, the download and GetFtpFileSize all expect that
        ' size.
        File.WriteAllText(Path.Combine(root, "a file.txt"), New String("a"c, 3000))
        File.WriteAllText(Path.Combine(root, "sub", "b.txt"), "bb")
        File.WriteAllText(Path.Combine(root, "sub", "deeper", "c.txt"), "c")
    End Sub

    <Fact>
    Public Sub ListsFilesAndFoldersWithTheirSizes()
        ' The list is sorted because the server's order is not fixed. "a file.txt" sorts before
        ' "sub", so list(0) is the file and list(1) the folder.
        Dim list = _client.GetFtpFileDataList(_remote).OrderBy(Function(d) d.FileName).ToList()
        Assert.Equal({"a file.txt", "sub"}, list.Select(Function(d) d.FileName))
        Assert.Equal(FtpClient.FTPObjectType.File, list(0).Type)
        Assert.Equal(3000L, list(0).Size)
        Assert.Equal(FtpClient.FTPObjectType.Directory, list(1).Type)
        Assert.True(_client.FileExist(_remote, "a file.txt"))
        ' FileExist checks the entry's type as well as its name, so the folder "sub" does not
        ' count as a file.
        Assert.False(_client.FileExist(_remote, "sub"))
        Assert.True(_client.DirectoryExist(_remote, "sub"))
        Assert.False(_client.DirectoryExist(_remote, "missing"))
        Assert.Equal(3000L, _client.GetFtpFileSize(_remote & "/a file.txt"))
        ' The expected count is 2, the two top-level entries of ContentPath, not the three files
        ' of the whole tree.
        Assert.Equal(2, _client.ContentPathFilesNumber)
    End Sub

    <Fact>
    Public Sub DownloadsAFileWithProgressAndFailsForAMissingOne()
        Dim events As New List(Of String)
        ' The handlers record only the order in which the events fire; their arguments are not
        ' checked.
        AddHandler _client.DownloadFileStarted, Sub(s, e) events.Add("started")
        AddHandler _client.DownloadFileProgressChanged, Sub(s, e) events.Add("progress")
        AddHandler _client.DownloadFileCompleted, Sub(s, e) events.Add("completed")

        Assert.Equal(FtpClient.FTPDownloadFileStatus.Success, _client.DownloadFile(_remote, "a file.txt", _local))
        Assert.Equal(3000, File.ReadAllText(Path.Combine(_local, "a file.txt")).Length)
        Assert.Equal("started", events.First())
        Assert.Equal("completed", events.Last())
        Assert.True(events.Where(Function(e) e = "progress").Count() >= 2)

        ' RetrysNumber is lowered before the missing file is requested. The call must return
        ' Failed rather than throw.
        _client.RetrysNumber = 1
        Assert.Equal(FtpClient.FTPDownloadFileStatus.Failed, _client.DownloadFile(_remote, "missing.txt", _local))
    End Sub

    <Fact>
    Public Sub DownloadsTheContentWithItsSubfolders()
        ' The nested file arrives at the same relative path, so DownloadContent recreates sub and
        ' deeper locally.
        Assert.Equal(FtpClient.FTPDownloadFileStatus.Success, _client.DownloadContent(_local))
        Assert.Equal("c", File.ReadAllText(Path.Combine(_local, "sub", "deeper", "c.txt")))
        ' The target "copy" does not exist yet. b.txt is expected directly inside it, not inside a
        ' "sub" folder below it.
        Assert.Equal(FtpClient.FTPDownloadFileStatus.Success, _client.DownloadDir(_remote & "/sub", Path.Combine(_local, "copy")))
        Assert.Equal("bb", File.ReadAllText(Path.Combine(_local, "copy", "b.txt")))
    End Sub

    <Fact>
    Public Sub DownloadsTheContentFromAServerThatListsTheDotEntries()
        Using server As New DotListingFtpServer()
            ' This server gives the same listing for every path and accepts every CWD. The
            ' download only finishes if the client skips "." and "..", because following them
            ' would descend into the same listing again and again.
            _client.ContentPath = server.Url & "/content"
            Assert.Equal(FtpClient.FTPDownloadFileStatus.Success, _client.DownloadContent(_local))
            Assert.Equal("content", File.ReadAllText(Path.Combine(_local, "f.txt")))
        End Using
    End Sub

    <Fact>
    Public Sub DeletesFilesFoldersAndContent()
        Assert.Equal(FtpClient.FTPDeleteFileStatus.Success, _client.DeleteFile(_remote, "a file.txt"))
        Assert.False(_client.FileExist(_remote, "a file.txt"))
        ' Deleting the file a second time returns Failed instead of throwing.
        Assert.Equal(FtpClient.FTPDeleteFileStatus.Failed, _client.DeleteFile(_remote, "a file.txt"))
        ' DeleteDir removes "deeper" although it still holds c.txt.
        Assert.Equal(FtpClient.FTPDeleteFileStatus.Success, _client.DeleteDir(_remote & "/sub/deeper"))
        Assert.False(_client.DirectoryExist(_remote & "/sub", "deeper"))
        ' Afterwards the remote folder can still be listed and is empty, so DeleteContent removes
        ' what is inside ContentPath but keeps the folder itself.
        Assert.Equal(FtpClient.FTPDeleteFileStatus.Success, _client.DeleteContent())
        Assert.Empty(_client.GetFtpFileDataList(_remote))
    End Sub

    <Fact>
    Public Sub TestsTheConnection()
        ' TestServerConnection uses ServerURI, not ContentPath. The cases run in order: a good
        ' login, then a wrong password, then port 99999, which is above 65535 and gives
        ' InvalidServerURI. Last comes port 1, where the WebException propagates to the caller
        ' instead of becoming a status.
        _client.ServerURI = "ftp://127.0.0.1:2121/"
        Assert.Equal(FtpClient.FTPConnectionStatus.Success, _client.TestServerConnection())
        _client.Password = "wrong"
        Assert.Equal(FtpClient.FTPConnectionStatus.AccessDanied, _client.TestServerConnection())
        _client.ServerURI = "ftp://127.0.0.1:99999/"
        Assert.Equal(FtpClient.FTPConnectionStatus.InvalidServerURI, _client.TestServerConnection())
        _client.ServerURI = "ftp://127.0.0.1:1/"
        Assert.Equal(Net.WebExceptionStatus.ConnectFailure, Assert.Throws(Of Net.WebException)(Function() _client.TestServerConnection()).Status)
    End Sub
End Class

''' <summary>
''' An FTP server on a free port of 127.0.0.1 whose every listing starts with the "." and ".."
''' entries that some servers send, followed by one file, f.txt, that holds "content".
''' </summary>
Friend Class DotListingFtpServer
    Implements IDisposable
    ''' <summary>
    ''' Port 0 lets the system pick a free port, so the tests need no fixed port for this server.
    ''' </summary>
    Private ReadOnly _listener As New Net.Sockets.TcpListener(Net.IPAddress.Loopback, 0)
    Public ReadOnly Url As String

    Public Sub New()
        _listener.Start()
        ' LocalEndpoint holds the assigned port only after Start, so Start must run first.
        Url = "ftp://127.0.0.1:" & CType(_listener.LocalEndpoint, Net.IPEndPoint).Port
        ' Serve runs on the thread pool, so the constructor returns at once with Url already set.
        Task.Run(AddressOf Serve)
    End Sub

    ''' <summary>
    ''' Control connections are served one after another. A second client waits until the first one
    ''' disconnects and ReadLine returns Nothing.
    ''' </summary>
    Private Sub Serve()
        Try
            Do
                ' AutoFlush sends each reply at once, and the CRLF line endings match the line
                ' format FTP uses for replies.
                Using client = _listener.AcceptTcpClient(), reader As New StreamReader(client.GetStream()), writer As New StreamWriter(client.GetStream()) With {.AutoFlush = True, .NewLine = vbCrLf}
                    ' This holds the data listener opened by the latest PASV; LIST and RETR accept
                    ' their connection on it.
                    Dim data As Net.Sockets.TcpListener = Nothing
                    writer.WriteLine("220 ready")
                    Dim line = reader.ReadLine()
                    Do While line IsNot Nothing
                        ' Only the command word is read and its arguments are ignored, so every
                        ' path and file name gets the same answer.
                        Dim command = line.Split(" "c)(0).ToUpperInvariant()
                        Select Case command
                            Case "USER" : writer.WriteLine("331 password please")
                            Case "PASS" : writer.WriteLine("230 logged in")
                            Case "PWD" : writer.WriteLine("257 ""/""")
                            Case "CWD" : writer.WriteLine("250 changed")
                            ' SIZE always answers 7, the length of "content".
                            Case "SIZE" : writer.WriteLine("213 7")
                            Case "PASV"
                                data = New Net.Sockets.TcpListener(Net.IPAddress.Loopback, 0)
                                data.Start()
                                Dim port = CType(data.LocalEndpoint, Net.IPEndPoint).Port
                                ' The port is sent as a high byte and a low byte. For port 50000
                                ' that is 195,80, because 195 × 256 + 80 = 50000.
                                writer.WriteLine($"227 Entering Passive Mode (127,0,0,1,{port \ 256},{port Mod 256})")
                            Case "LIST", "RETR"
                                writer.WriteLine("150 sending")
                                Using connection = data.AcceptTcpClient(), output As New StreamWriter(connection.GetStream())
                                    ' The trailing empty element makes the last listing line end
                                    ' with CRLF too. Disposing the writer flushes it and closes
                                    ' the connection, which tells the client the data is complete.
                                    output.Write(If(command = "RETR", "content", String.Join(vbCrLf, {
                                        "drwxr-xr-x 2 user group 4096 Jan 1 00:00 .",
                                        "drwxr-xr-x 9 user group 4096 Jan 1 00:00 ..",
                                        "-rw-r--r-- 1 user group 7 Jan 1 00:00 f.txt", ""})))
                                End Using
                                ' Each transfer uses its own data listener, and the next PASV
                                ' opens a fresh one.
                                data.Stop()
                                writer.WriteLine("226 done")
                            Case Else : writer.WriteLine("200 ok")
                        End Select
                        line = reader.ReadLine()
                    Loop
                End Using
            Loop
        Catch ex As Exception
            ' The listener was stopped.
        End Try
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' Stopping the listener makes the blocked AcceptTcpClient in Serve throw, and the catch
        ' there ends the task.
        _listener.Stop()
    End Sub
End Class
