''' <summary>
''' FtpClient against the update server's stand-in (the test command starts it on 127.0.0.1:2121
''' and names its folder in QUARAREX_FTP_ROOT). Each test works in a folder of its own there.
''' </summary>
Public Class FtpClientTests
    Private ReadOnly _name As String = Guid.NewGuid().ToString("N")
    Private ReadOnly _remote As String = "ftp://127.0.0.1:2121/" & _name
    Private ReadOnly _client As New FtpClient With {.Username = "<FTP_USERNAME>", .Password = "<FTP_PASSWORD>", .ContentPath = "ftp://127.0.0.1:2121/" & _name}
    Private ReadOnly _local As String = NewFolder()

    Public Sub New()
        Dim root = Path.Combine(Environment.GetEnvironmentVariable("QUARAREX_FTP_ROOT"), _name)
        Directory.CreateDirectory(Path.Combine(root, "sub", "deeper"))
        File.WriteAllText(Path.Combine(root, "a file.txt"), New String("a"c, 3000))
        File.WriteAllText(Path.Combine(root, "sub", "b.txt"), "bb")
        File.WriteAllText(Path.Combine(root, "sub", "deeper", "c.txt"), "c")
    End Sub

    <Fact>
    Public Sub ListsFilesAndFoldersWithTheirSizes()
        Dim list = _client.GetFtpFileDataList(_remote).OrderBy(Function(d) d.FileName).ToList()
        Assert.Equal({"a file.txt", "sub"}, list.Select(Function(d) d.FileName))
        Assert.Equal(FtpClient.FTPObjectType.File, list(0).Type)
        Assert.Equal(3000L, list(0).Size)
        Assert.Equal(FtpClient.FTPObjectType.Directory, list(1).Type)
        Assert.True(_client.FileExist(_remote, "a file.txt"))
        Assert.False(_client.FileExist(_remote, "sub"))
        Assert.True(_client.DirectoryExist(_remote, "sub"))
        Assert.False(_client.DirectoryExist(_remote, "missing"))
        Assert.Equal(3000L, _client.GetFtpFileSize(_remote & "/a file.txt"))
        Assert.Equal(2, _client.ContentPathFilesNumber)
    End Sub

    <Fact>
    Public Sub DownloadsAFileWithProgressAndFailsForAMissingOne()
        Dim events As New List(Of String)
        AddHandler _client.DownloadFileStarted, Sub(s, e) events.Add("started")
        AddHandler _client.DownloadFileProgressChanged, Sub(s, e) events.Add("progress")
        AddHandler _client.DownloadFileCompleted, Sub(s, e) events.Add("completed")

        Assert.Equal(FtpClient.FTPDownloadFileStatus.Success, _client.DownloadFile(_remote, "a file.txt", _local))
        Assert.Equal(3000, File.ReadAllText(Path.Combine(_local, "a file.txt")).Length)
        Assert.Equal("started", events.First())
        Assert.Equal("completed", events.Last())
        Assert.True(events.Where(Function(e) e = "progress").Count() >= 2)

        _client.RetrysNumber = 1
        Assert.Equal(FtpClient.FTPDownloadFileStatus.Failed, _client.DownloadFile(_remote, "missing.txt", _local))
    End Sub

    <Fact>
    Public Sub DownloadsTheContentWithItsSubfolders()
        Assert.Equal(FtpClient.FTPDownloadFileStatus.Success, _client.DownloadContent(_local))
        Assert.Equal("c", File.ReadAllText(Path.Combine(_local, "sub", "deeper", "c.txt")))
        Assert.Equal(FtpClient.FTPDownloadFileStatus.Success, _client.DownloadDir(_remote & "/sub", Path.Combine(_local, "copy")))
        Assert.Equal("bb", File.ReadAllText(Path.Combine(_local, "copy", "b.txt")))
    End Sub

    <Fact>
    Public Sub DeletesFilesFoldersAndContent()
        Assert.Equal(FtpClient.FTPDeleteFileStatus.Success, _client.DeleteFile(_remote, "a file.txt"))
        Assert.False(_client.FileExist(_remote, "a file.txt"))
        Assert.Equal(FtpClient.FTPDeleteFileStatus.Failed, _client.DeleteFile(_remote, "a file.txt"))
        Assert.Equal(FtpClient.FTPDeleteFileStatus.Success, _client.DeleteDir(_remote & "/sub/deeper"))
        Assert.False(_client.DirectoryExist(_remote & "/sub", "deeper"))
        Assert.Equal(FtpClient.FTPDeleteFileStatus.Success, _client.DeleteContent())
        Assert.Empty(_client.GetFtpFileDataList(_remote))
    End Sub

    <Fact>
    Public Sub TestsTheConnection()
        _client.ServerURI = "ftp://127.0.0.1:2121/"
        Assert.Equal(FtpClient.FTPConnectionStatus.Success, _client.TestServerConnection())
        _client.Password = "wrong"
        Assert.Equal(FtpClient.FTPConnectionStatus.AccessDanied, _client.TestServerConnection())
    End Sub
End Class
