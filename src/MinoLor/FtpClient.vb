' Lists, downloads and deletes FTP content under ContentPath by walking directories recursively
' with FtpWebRequest. For listings, GetFtpDirectoryDetailsList sends LIST, GetFtpFileData turns
' each reply line into an FTPFileData, and GetFtpFileDataList drops the "." and ".." entries. The
' delete and download methods recurse over those lists. Every request reads the same instance
' state: credentials, TimeoutRequest, and RetrysNumber as the attempt limit. Option Compare Text
' makes the = string comparisons case-insensitive, so FileExist and DirectoryExist match "Data"
' against "data", and a leading "D" in a listing line counts as a directory.
Option Compare Text

Imports System
Imports System.IO
Imports System.Net
Imports System.ComponentModel

Public Class FtpClient
	'Perintah standar FTP
	'LIST - Mendapatkan daftar file yang ada di server
	'RETR - Mendownload file
	'STOR - Mengupload file
	'DELE - Menghapus file
	'RMD - Menghapus directory
	'MKD - Membuat directory
	'PWD - Mendapatkan direktory saat ini
	'SIZE - Mendapatkan ukuran file


	'Store all private values declose
	Private _serverUri As String
	Private _contentPath As String
	Private _username As String
	Private _password As String

	Const RETRY As Integer = 3 'Retry tiga kali jika ada kegagalan pada koneksi
	Const TIMEOUT_REQUEST_DEFAULT As Integer = 30000 '30 Second for a timeout request
	''' <summary>
	''' Attempt limit read by DeleteFile and DownloadFile. With a value of 0 or less, DeleteFile
	''' sends nothing and reports Success.
	''' </summary>
	Private _retrysNumber As Integer = FtpClient.RETRY
	''' <summary>
	''' In milliseconds; every request that sets Timeout copies it.
	''' </summary>
	Private _timeoutRequest As Integer = FtpClient.TIMEOUT_REQUEST_DEFAULT

	Public Enum FTPConnectionStatus
		Success '= 0
		InvalidServerURI '= 1
		AccessDanied '= 2
		Timeout '= 3
	End Enum
	Public Enum FTPDownloadFileStatus
		Success '= 0
		Failed '= 1
		Cancelled '= 2
	End Enum

	Public Enum FTPDeleteFileStatus
		Success '= 0
		Failed '= 1
	End Enum

#Region "Properties"
	Property ServerURI() As String
		Get
			Return _serverUri
		End Get
		Set(ByVal Value As String)
			_serverUri = Value
		End Set
	End Property
	Public Property ContentPath() As String
		Get
			Return _contentPath
		End Get
		Set(ByVal Value As String)
			_contentPath = Value
		End Set
	End Property
	Property Username() As String
		Get
			Return _username
		End Get
		Set(ByVal Value As String)
			_username = Value
		End Set
	End Property
	Property Password() As String
		Get
			Return _password
		End Get
		Set(ByVal Value As String)
			_password = Value
		End Set
	End Property

	''' <summary>
	''' Counts the entries of ContentPath with NLST, or returns -1 on a WebException. The reply ends
	''' with a line terminator, so the split leaves one trailing piece: "a" CRLF "b" CRLF gives
	''' three pieces and the result 2, while an empty reply gives one piece and the result 0.
	''' </summary>
	ReadOnly Property ContentPathFilesNumber As Integer
		Get
			Try
				Dim request As FtpWebRequest = DirectCast(WebRequest.Create(ContentPath), FtpWebRequest)
				request.Credentials = New NetworkCredential(Username, Password)
				request.KeepAlive = False
				request.Timeout = TimeoutRequest
				request.Method = "NLST"
				Dim response As FtpWebResponse = DirectCast(request.GetResponse(), FtpWebResponse)

				Dim reader As New IO.StreamReader(response.GetResponseStream, System.Text.Encoding.ASCII)
				Dim folder As String() = reader.ReadToEnd().Split(vbCrLf)

				reader.Close()
				response.Close()

				Return folder.Length - 1
			Catch ex As Net.WebException
				Return -1
			End Try
		End Get
	End Property

	Public Property RetrysNumber As Integer
		Get
			Return _retrysNumber
		End Get
		Set(value As Integer)
			_retrysNumber = value
		End Set
	End Property

	Public Property TimeoutRequest As Integer
		Get
			Return _timeoutRequest
		End Get
		Set(value As Integer)
			_timeoutRequest = value
		End Set
	End Property

#End Region

#Region "Events"
	Public Event DownloadFileProgressChanged(sender As Object, e As FTPClientDownloadEventArgs)
	Public Event DownloadFileStarted(sender As Object, e As FTPClientDownloadEventArgs)
	Public Event DownloadFileCompleted(sender As Object, e As FTPClientDownloadEventArgs)
	Public Event DownloadFileCancelled(sender As Object, e As FTPClientDownloadEventArgs)

#End Region

#Region "Search Utility"
	Public Structure FTPFileData
		Dim FileName As String
		Dim Type As FTPObjectType
		Dim Month As String
		Dim Day As Integer
		Dim Size As Long
	End Structure

	Public Enum FTPObjectType
		File
		Directory
	End Enum

	''' <summary>
	''' Parses one Unix-style LIST line and fills only Type, FileName and Size. The line must be
	''' non-empty or Substring throws. A file line needs at least five fields or the size lookup
	''' goes out of range.
	''' </summary>
	Private Function GetFtpFileData(ByVal detailedFileString As String) As FTPFileData
		Dim fileData As New FTPFileData
		If detailedFileString.Substring(0, 1) = "d" Then
			fileData.Type = FTPObjectType.Directory
		Else
			fileData.Type = FTPObjectType.File
		End If
		Dim isRepeated As Boolean = False
		Dim i As Integer
		' Collapses every run of spaces to one so Split yields one field per column. After a
		' removal, i is stepped back so the character shifted into position i is checked again.
		While i < detailedFileString.Length
			If detailedFileString(i) = " "c Then
				If isRepeated Then
					detailedFileString = detailedFileString.Remove(i, 1)
					i -= 1
				Else
					isRepeated = True
				End If
			Else
				isRepeated = False
			End If
			i += 1
		End While

		' For "-rw-r--r-- 1 user group 2048 Jan 15 10:30 my file.txt", field 4 is "2048" and
		' fields 8 onward are joined into "my file.txt". Runs of spaces inside a name come back as
		' single spaces, and a line with fewer than nine fields leaves FileName as Nothing.
		Dim details As String() = detailedFileString.Split(" ")
		Dim currentIndex As Integer = 8
		Dim currentSizeIndex As Integer = 4
		For index = currentIndex To details.Length - 1
			If index = currentIndex Then
				fileData.FileName = details(index)
			Else
				fileData.FileName += " " & details(index)
			End If
		Next


		' Directories keep Size at 0, because their size column is not read.
		If fileData.Type = FTPObjectType.Directory Then
			Return fileData
		End If
		fileData.Size = CLng(details(currentSizeIndex))
		Return fileData
	End Function

	''' <summary>
	''' Sends LIST to FTPPath and returns the trimmed reply lines; a WebException from the request
	''' reaches the caller.
	''' </summary>
	Private Function GetFtpDirectoryDetailsList(FTPPath As String) As String()
		Dim request As FtpWebRequest = DirectCast(WebRequest.Create(FTPPath), FtpWebRequest)
		request.Credentials = New NetworkCredential(Username, Password)
		request.KeepAlive = False
		request.Timeout = TimeoutRequest
		request.Method = "LIST"
		Dim response As FtpWebResponse = DirectCast(request.GetResponse(), FtpWebResponse)
		Dim reader As New StreamReader(response.GetResponseStream(), System.Text.Encoding.ASCII)
		Dim files As String() = reader.ReadToEnd().Split(vbCrLf)
		reader.Close()
		' Drops the empty piece after the final line terminator, so an empty reply becomes an
		' empty array rather than one blank line that GetFtpFileData could not parse.
		Array.Resize(files, files.Length - 1)
		For i = 0 To files.Length - 1
			' Trim also removes any line-break character left at either edge of a piece by the
			' split.
			files(i) = files(i).Trim()
		Next

		response.Close()
		Return files
	End Function


	''' <summary>
	''' Builds one parsed entry per listing line, in server order.
	''' </summary>
	Public Function GetFtpFileDataList(FTPPath As String) As FTPFileData()
		Dim files As String() = GetFtpDirectoryDetailsList(FTPPath)
		Dim data(files.Length - 1) As FTPFileData
		For i = 0 To files.Length - 1
			data(i) = GetFtpFileData(files(i))
		Next
		' Leaves out the "." and ".." entries that some servers list, so no caller recurses
		' into the same folder or its parent.
		Return Array.FindAll(data, Function(d) d.FileName <> "." AndAlso d.FileName <> "..")
	End Function
#End Region

#Region "Delete Utility"

	''' <summary>
	''' Empties ContentPath without removing the folder itself. It stops at the first failure and
	''' leaves earlier deletions in place. Only WebException and UriFormatException become Failed; a
	''' parse error from the listing reaches the caller.
	''' </summary>
	Public Function DeleteContent() As FTPDeleteFileStatus
		Try
			Dim filePath As String = ContentPath

			Dim data As FTPFileData() = GetFtpFileDataList(filePath)
			For Each objectFile As FTPFileData In data
				If objectFile.Type = FTPObjectType.File Then
					If DeleteFile(filePath, objectFile.FileName) = FTPDeleteFileStatus.Failed Then
						Return FTPDeleteFileStatus.Failed
					End If
				Else
					If DeleteDir(ContentPath & "/" & objectFile.FileName) = FTPDeleteFileStatus.Failed Then
						Return FTPDeleteFileStatus.Failed
					End If
				End If
			Next
		Catch ex As WebException
			Return FTPDeleteFileStatus.Failed
		Catch ex As UriFormatException
			Return FTPDeleteFileStatus.Failed
		End Try
		Return FTPDeleteFileStatus.Success
	End Function


	''' <summary>
	''' Works depth-first: files and subfolders go first, then RMD removes the folder, which is
	''' empty by then. A failure anywhere in the subtree returns Failed at once.
	''' </summary>
	Public Function DeleteDir(directoryPath As String) As FTPDeleteFileStatus
		Try
			Dim data As FTPFileData() = GetFtpFileDataList(directoryPath)
			For Each objectFile As FTPFileData In data
				If objectFile.Type = FTPObjectType.File Then
					If DeleteFile(directoryPath, objectFile.FileName) = FTPDeleteFileStatus.Failed Then
						Return FTPDeleteFileStatus.Failed
					End If
				Else
					If DeleteDir(directoryPath & "/" & objectFile.FileName) = FTPDeleteFileStatus.Failed Then
						Return FTPDeleteFileStatus.Failed
					End If
				End If
			Next

			Dim request As FtpWebRequest = DirectCast(WebRequest.Create(directoryPath), FtpWebRequest)
			request.Credentials = New NetworkCredential(Username, Password)
			request.KeepAlive = False
			request.Method = "RMD"

			Dim response As FtpWebResponse = DirectCast(request.GetResponse(), FtpWebResponse)

			response.Close()
		Catch ex As WebException
			Return FTPDeleteFileStatus.Failed
		Catch ex As UriFormatException
			Return FTPDeleteFileStatus.Failed
		End Try
		Return FTPDeleteFileStatus.Success
	End Function

	''' <summary>
	''' Each attempt sends DELE to sourcePath/file. Any exception counts as a failed attempt. With
	''' RetrysNumber 3, failures on attempts 1 and 2 retry, and a failure on attempt 3 returns
	''' Failed.
	''' </summary>
	Public Function DeleteFile(sourcePath As String, file As String) As FTPDeleteFileStatus
		Dim retryCount As Integer = 1
		While retryCount <= Me.RetrysNumber
			Try
				Dim request As FtpWebRequest = DirectCast(WebRequest.Create(sourcePath & "/" & file), FtpWebRequest)
				request.Credentials = New NetworkCredential(Username, Password)
				request.KeepAlive = False
				request.Timeout = TimeoutRequest
				request.Method = "DELE"
				Dim response As FtpWebResponse = DirectCast(request.GetResponse(), FtpWebResponse)

				response.GetResponseStream().Close()
				response.Close()

				' Pushes the counter past the limit so the loop ends and Success is returned.
				retryCount = Me.RetrysNumber + 1
			Catch ex As Exception
				If retryCount = Me.RetrysNumber Then
					Return FTPDeleteFileStatus.Failed
				End If
				retryCount += 1
			End Try
		End While
		Return FTPDeleteFileStatus.Success
	End Function

	''' <summary>
	''' Looks only at direct children of sourcePath and ignores file entries with the same name.
	''' Listing errors are not caught here.
	''' </summary>
	Public Function DirectoryExist(sourcePath As String, directory As String) As Boolean
		Dim data As FTPFileData() = GetFtpFileDataList(sourcePath)
		For Each objectFile As FTPFileData In data
			If ((objectFile.Type = FTPObjectType.Directory) AndAlso (objectFile.FileName = directory)) Then
				Return True
			End If
		Next
		Return False
	End Function


#End Region

#Region "Download Utility"

	''' <summary>
	''' Mirrors ContentPath into destinationDir. Only top-level files receive the worker and the
	''' known size; subfolders go through DownloadDir, which passes neither, so cancellation is
	''' checked only while top-level files download.
	''' </summary>
	Public Function DownloadContent(destinationDir As String, Optional worker As BackgroundWorker = Nothing) As FTPDownloadFileStatus
		Try
			'Mendownload isi folder didalam content ke destinationDir
			If (Not Directory.Exists(destinationDir)) Then
				Directory.CreateDirectory(destinationDir)
			End If
			Dim data As FTPFileData() = GetFtpFileDataList(ContentPath)
			For Each objectFile As FTPFileData In data
				If objectFile.Type = FTPObjectType.File Then
					If DownloadFile(ContentPath, objectFile.FileName, destinationDir, worker, objectFile.Size) = FTPDownloadFileStatus.Failed Then
						Return FTPDownloadFileStatus.Failed
					End If
				Else
					' A folder name that would resolve outside destinationDir yields Nothing and
					' fails the whole download.
					Dim localDir As String = ResolveLocalPath(destinationDir, objectFile.FileName)
					If localDir Is Nothing OrElse DownloadDir(ContentPath & "/" & objectFile.FileName, localDir) = FTPDownloadFileStatus.Failed Then
						Return FTPDownloadFileStatus.Failed
					End If
				End If
			Next
		Catch ex As WebException
			Return FTPDownloadFileStatus.Failed
		Catch ex As UriFormatException
			Return FTPDownloadFileStatus.Failed
		End Try
		Return FTPDownloadFileStatus.Success
	End Function

	''' <summary>
	''' Each file here reaches DownloadFile with the default size of -1, so DownloadFile asks the
	''' server for the size with SIZE before downloading.
	''' </summary>
	Public Function DownloadDir(ByVal sourcePath As String, ByVal destinationDir As String) As FTPDownloadFileStatus
		'Mendownload seluruh file yang ada didalam folder tersebut
		Try
			If (Not Directory.Exists(destinationDir)) Then
				Directory.CreateDirectory(destinationDir)
			End If
			Dim data As FTPFileData() = GetFtpFileDataList(sourcePath)

			For Each objectFile As FTPFileData In data
				If Not objectFile.FileName = "." AndAlso Not objectFile.FileName = ".." Then
					If objectFile.Type = FTPObjectType.File Then
						If DownloadFile(sourcePath, objectFile.FileName, destinationDir) = FTPDownloadFileStatus.Failed Then
							Return FTPDownloadFileStatus.Failed
						End If
					Else
						Dim localDir As String = ResolveLocalPath(destinationDir, objectFile.FileName)
						If localDir Is Nothing OrElse DownloadDir(sourcePath & "/" & objectFile.FileName, localDir) = FTPDownloadFileStatus.Failed Then
							Return FTPDownloadFileStatus.Failed
						End If
					End If
				End If
			Next
		Catch ex As WebException
			Return FTPDownloadFileStatus.Failed
		Catch ex As UriFormatException
			Return FTPDownloadFileStatus.Failed
		End Try
		Return FTPDownloadFileStatus.Success
	End Function

	''' <summary>
	''' Returns Path.Combine(baseDir, name) only when its full path equals baseDir or lies beneath
	''' it; otherwise it returns Nothing. With baseDir "C:\dl", the name "sub" gives "C:\dl\sub",
	''' while "..\x" resolves to "C:\x" and is rejected. A rooted name replaces the base in
	''' Path.Combine and is usually rejected as well.
	''' </summary>
	Private Shared Function ResolveLocalPath(baseDir As String, name As String) As String
		Dim combined As String = Path.Combine(baseDir, name)
		' Empty strings become "." because GetFullPath throws on an empty path. Trailing
		' separators are trimmed so "C:\dl\" and "C:\dl" compare equal.
		Dim basePath As String = Path.GetFullPath(If(String.IsNullOrEmpty(baseDir), ".", baseDir)).TrimEnd(Path.DirectorySeparatorChar, Path.AltDirectorySeparatorChar)
		Dim fullPath As String = Path.GetFullPath(If(String.IsNullOrEmpty(combined), ".", combined)).TrimEnd(Path.DirectorySeparatorChar, Path.AltDirectorySeparatorChar)
		' The separator appended before StartsWith keeps "C:\dl2" from counting as inside "C:\dl".
		' Both comparisons ignore case.
		If fullPath.Equals(basePath, StringComparison.OrdinalIgnoreCase) OrElse fullPath.StartsWith(basePath & Path.DirectorySeparatorChar, StringComparison.OrdinalIgnoreCase) Then
			Return combined
		End If
		Return Nothing
	End Function


	''' <summary>
	''' Downloads sourcePath/file to destinationDir in 1024-byte reads, making up to RetrysNumber
	''' attempts. The same event-args object is reused for every event and attempt. Only
	''' WebException is retried; other exceptions, such as a local file error, reach the caller
	''' after the Finally block runs.
	''' </summary>
	Public Function DownloadFile(sourcePath As String, file As String, destinationDir As String, Optional worker As BackgroundWorker = Nothing, Optional fileSize As Long = -1) As FTPDownloadFileStatus
		Dim e As FTPClientDownloadEventArgs = New FTPClientDownloadEventArgs
		Dim targetStream As FileStream = Nothing
		Dim responseStream As IO.Stream = Nothing
		Dim request As FtpWebRequest = Nothing
		Dim retryCount As Integer = 0
		Dim openTargetStream As Boolean
		Dim totalBytesRead As Long

		Dim targetPath As String = ResolveLocalPath(destinationDir, file)
		If targetPath Is Nothing Then
			Return FTPDownloadFileStatus.Failed
		End If

		Do
			Try
				openTargetStream = False
				' The counter starts at 0 and counts attempts, so the third attempt sees 3 when
				' RetrysNumber is 3.
				retryCount += 1

				'Mendefinisikan lokasi target dan sumber dari file
				totalBytesRead = 0

				' Get the object used to communicate with the server.
				request = DirectCast(WebRequest.Create(sourcePath & "/" & file), FtpWebRequest)

				request.Credentials = New NetworkCredential(Username, Password)

				request.KeepAlive = False
				request.Method = "RETR" 'RETR merupakan salah satu kode perintah FTP untuk mendownload file

				'Memberikan timeout terhadap request sebagimana time yang didefinisikan pada class(PRIVATE TIMEOUT_REQUEST_DEFAULT = 30000)
				request.Timeout = TimeoutRequest

				' The size is fetched before RETR so the catch block can compare received bytes
				' with it. If SIZE fails, fileSize stays -1 and is asked for again on the next
				' attempt.
				If fileSize = -1 Then 'Pengecekan apakah size file telah ditentukan, jika tidak maka ditentukan melalui request
					fileSize = GetFtpFileSize(sourcePath & "/" & file)
				End If

				' Get the response stream containing the content of the file.
				Dim response As FtpWebResponse = DirectCast(request.GetResponse(), FtpWebResponse)

				e._fileName = file
				e._dimension = fileSize

				RaiseEvent DownloadFileStarted(Me, e)

				'Membuat file di destination jika foldernya tidak ada
				If (Not Directory.Exists(destinationDir)) Then
					Directory.CreateDirectory(destinationDir)
				End If

				' FileMode.Create truncates the file, so each retry writes from byte zero.
				targetStream = New FileStream(targetPath, FileMode.Create, FileAccess.Write)
				openTargetStream = True
				responseStream = response.GetResponseStream()

				Dim buffer(1024) As Byte
				Dim bytesRead As Integer = responseStream.Read(buffer, 0, 1024)
				totalBytesRead += bytesRead

				Do While (Not bytesRead = 0)
					' Returning here still runs the Finally block, which closes both streams; the
					' bytes already written stay in the file.
					If ((Not worker Is Nothing) AndAlso (worker.CancellationPending = True)) Then
						RaiseEvent DownloadFileCancelled(Me, e)
						Return FTPDownloadFileStatus.Cancelled
					End If
					targetStream.Write(buffer, 0, bytesRead)
					bytesRead = responseStream.Read(buffer, 0, 1024)
					totalBytesRead += bytesRead
					' Progress is raised after every read, including the final zero-byte read, so
					' the last event carries the full total.
					e._bytesDownloaded = totalBytesRead
					RaiseEvent DownloadFileProgressChanged(Me, e)
				Loop

				' Marks success: Continue Do goes to the Until test, which now ends the loop, and
				' the check after the loop reports Success.
				retryCount = _retrysNumber
				Continue Do
			Catch ex As WebException
				' An error after the target was opened and at least fileSize bytes arrived
				' counts as a finished download; with an unknown size (-1) it never does.
				' Otherwise the last attempt returns Failed and earlier attempts retry.
				If (((openTargetStream = True) AndAlso (fileSize <> -1) AndAlso (totalBytesRead >= fileSize))) Then
					retryCount = _retrysNumber
				Else
					' On an earlier attempt the loop goes around again, because retryCount is
					' still below the limit.
					If retryCount = _retrysNumber Then
						Return FTPDownloadFileStatus.Failed
					End If
				End If
			Finally
				If openTargetStream = True Then
					' Aborting first ends the data connection, so closing the response stream does
					' not wait for the rest of the transfer, for example after a cancel.
					request.Abort()
					responseStream.Flush()
					targetStream.Flush()
					targetStream.Close()
					responseStream.Close()

					openTargetStream = False

				ElseIf request IsNot Nothing Then
					' Also when the target file could not be opened: this releases the connection.
					request.Abort()
				End If
			End Try
		Loop Until retryCount >= _retrysNumber 'Melakukan retry selama 3 kali

		'Setelah retry selesai, event completed donwload akan dipanggil, dan kita akan menentukan status yang merefleksikan bahwa proses donlot berhasil
		If retryCount = _retrysNumber Then
			RaiseEvent DownloadFileCompleted(Me, e)
			Return FTPDownloadFileStatus.Success
		Else
			Return FTPDownloadFileStatus.Failed
		End If
	End Function


	''' <summary>
	''' Case-insensitive match on a file entry directly under sourcePath; folders with that name do
	''' not count. Listing errors are not caught here.
	''' </summary>
	Public Function FileExist(ByVal sourcePath As String, ByVal file As String) As Boolean

		Dim data As FTPFileData() = GetFtpFileDataList(sourcePath)
		For Each objectFile As FTPFileData In data
			If ((objectFile.Type = FTPObjectType.File) AndAlso (objectFile.FileName = file)) Then
				Return True
			End If
		Next
		Return False
	End Function

	''' <summary>
	''' Returns the length from the SIZE reply, or -1 (unknown) after any exception.
	''' </summary>
	Public Function GetFtpFileSize(filePath As String) As Long
		Try
			Dim request As FtpWebRequest = DirectCast(WebRequest.Create(filePath), FtpWebRequest)

			' Get the object used to communicate with the server.
			request.Credentials = New NetworkCredential(Username, Password)
			request.KeepAlive = False
			request.Timeout = TimeoutRequest
			request.Method = "SIZE"
			Dim response As FtpWebResponse = DirectCast(request.GetResponse(), FtpWebResponse)

			Dim fileSize As Long = response.ContentLength
			response.Close()

			Return fileSize
		Catch ex As Exception
			Console.WriteLine(ex.Message)
			Return -1
		End Try
	End Function

#End Region

#Region "Test Server Connection"
	''' <summary>
	''' Probes ServerURI, not ContentPath, with NLST. Every ProtocolError, meaning any error reply
	''' from the server including a rejected login, maps to AccessDanied.
	''' </summary>
	Public Function TestServerConnection() As FTPConnectionStatus
		Dim reqFTP As FtpWebRequest = Nothing
		Dim response As FtpWebResponse = Nothing
		Try
			reqFTP = DirectCast(FtpWebRequest.Create(_serverUri), FtpWebRequest)
			reqFTP.Credentials = New NetworkCredential(_username, _password)
			reqFTP.KeepAlive = False
			reqFTP.Method = "NLST"
			reqFTP.Timeout = Me.TimeoutRequest
			response = DirectCast(reqFTP.GetResponse(), FtpWebResponse)

		Catch ex As UriFormatException
			' reqFTP is Nothing when Create itself rejected the URI, hence the guard.
			If reqFTP IsNot Nothing Then reqFTP.Abort()
			If response IsNot Nothing Then response.Close()
			Return FTPConnectionStatus.InvalidServerURI

		Catch ex As WebException
			Select Case ex.Status
				Case WebExceptionStatus.ProtocolError
					reqFTP.Abort()
					If response IsNot Nothing Then response.Close()
					Return FTPConnectionStatus.AccessDanied
				Case WebExceptionStatus.Timeout
					reqFTP.Abort()
					If response IsNot Nothing Then response.Close()
					Return FTPConnectionStatus.Timeout
				Case Else
					' No status fits, such as an unreachable host: the caller gets the error.
					reqFTP.Abort()
					Throw
			End Select
		End Try
		' Reached only after GetResponse succeeded, so response is set here.
		reqFTP.Abort()
		response.Close()
		Return FTPConnectionStatus.Success
	End Function
#End Region

End Class
