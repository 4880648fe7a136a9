Imports MinoLor
Imports MinoLor.Data
Imports MinoLor.Data.Frontend
Imports System.IO

Public Class UpdateManager


  ''' <summary>
  ''' Raised once by StartUpdate before any file is touched, with Progress 0 and an empty message.
  ''' </summary>
  Public Event OperationStart(ByVal sender As Object, ByVal e As UpdateManagerEventArgs)

  ''' <summary>
  ''' Raised by StartUpdate before each of its four steps, with Progress 20, 40, 60 and 80 and a
  ''' German status text meant for display.
  ''' </summary>
  Public Event OperationProgress(ByVal sender As Object, ByVal e As UpdateManagerEventArgs)

  ''' <summary>
  ''' Raised only after every step of StartUpdate has returned; if a copy or the backend update
  ''' throws, listeners receive no end event.
  ''' </summary>
  Public Event OperationEnd(ByVal sender As Object, ByVal e As UpdateManagerEventArgs)

  

  ''' <summary>
  ''' Download INI with current update version from server.
  ''' </summary>
  Private Shared Function DownloadUpdateIni() As FtpClient.FTPDownloadFileStatus


    Dim client As New FtpClient
    client.Username = "<FTP_USERNAME>"
    client.Password = "<FTP_PASSWORD>"

    ' DevMode selects the development server address, otherwise the production one; the INI is
    ' saved into LocalUpdatePath under the same file name that UpdateAvailable later reads.
    Dim ftpAdress As String
    Using frontendManager As New DataManager(My.Settings.FrontendDb)

			If My.Settings.DevMode Then
				ftpAdress = My.Settings.UpdateIniServerDev
			Else
				ftpAdress = My.Settings.UpdateIniServer
			End If

		End Using

		' The FTP status is passed through unchanged, and UpdateAvailable treats anything other
		' than Success as no update.
		Return client.DownloadFile(ftpAdress, _
                                    "quararexwv.ini", _
                                    LocalUpdatePath)

  End Function


  ''' <summary>
  ''' Check whether the server offers a newer version than the installed one.
  ''' </summary>
  Public Shared Function UpdateAvailable(ByVal downloadIni As Boolean) As Boolean

		' True after a successful download, or at once when the caller passes downloadIni False to
		' reuse an INI already present in LocalUpdatePath.
		Dim iniDownloadSuccessful As Boolean


		If downloadIni Then

			Dim ftpResult = DownloadUpdateIni()

			If ftpResult = FtpClient.FTPDownloadFileStatus.Success Then
				iniDownloadSuccessful = True
			Else
				iniDownloadSuccessful = False
			End If

		Else
			iniDownloadSuccessful = True
		End If


		If iniDownloadSuccessful Then

			' The first line of the INI must hold the server version as a whole number; a missing
			' file or an empty first line yields False.
			Dim updateIniFileName = My.Computer.FileSystem.CombinePath(LocalUpdatePath, "quararexwv.ini")
			If Not My.Computer.FileSystem.FileExists(updateIniFileName) Then
				Return False
			End If

			Dim sr As System.IO.StreamReader = My.Computer.FileSystem.OpenTextFileReader(updateIniFileName)
			Dim serverVersion As String = sr.ReadLine()
			sr.Close()
			If String.IsNullOrEmpty(serverVersion) Then
				Return False
			End If
			' CType throws on a non-numeric line, so that case raises an exception instead of
			' returning False.
			Dim serverInt As Integer = CType(serverVersion, Integer)

			Dim clientVersion As String
			' The installed version comes from the frontend database and is compared as an
			' integer, e.g. server 12 against client 11 reports an update, while 11 against 11
			' does not.
			clientVersion = New DataManager(My.Settings.FrontendDb).GetVersion()

			If String.IsNullOrEmpty(clientVersion) Then
				Return False
			End If
			Dim clientInt = CType(clientVersion, Integer)

			If serverInt > clientInt Then
				' update is available
				If downloadIni Then
					' quararex.ini download has worked, make sure to delete ini-File to prevent prohibition of update afterwards
					Try
						' Deletion happens only for a freshly downloaded INI; with downloadIni
						' False the local file is left in place.
						My.Computer.FileSystem.DeleteFile(updateIniFileName)
					Catch ex As Exception
						' do nothing, file will be overwritten on next download
					End Try
				End If
				Return True
			Else
				Return False
			End If

		Else
			Return False
		End If

	End Function


	''' <summary>
	''' Reachability is judged by opening a read stream to a fixed web address; any exception, such
	''' as a name lookup or timeout failure, yields False.
	''' </summary>
	Public Shared Function CheckForInternetConnection() As Boolean
		Try
			Using client = New System.Net.WebClient()
				Using stream = client.OpenRead("http://www.google.com")
					Return True
				End Using
			End Using
		Catch ex As Exception
			Return False
		End Try
	End Function



	''' <summary>
	''' The steps run in a fixed order: back up the frontend, overwrite it with the new copy, back
	''' up the backend, then migrate the backend. The new frontend must already sit in
	''' LocalUpdatePath under the installed frontend's file name.
	''' </summary>
	Public Sub StartUpdate()

    RaiseEvent OperationStart(Me, New UpdateManagerEventArgs With {.Message = "", .Progress = 0})

    Dim backupDir = Path.GetDirectoryName(My.Settings.FrontendDb)
    Dim backupBackendDir = Path.GetDirectoryName(My.Settings.BackendDb)

    TraceHelper.WriteTrace("Make a copy (for security) of the current quararex frontend db in ./Frontend/Backup folder.")
    RaiseEvent OperationProgress(Me, New UpdateManagerEventArgs With {
                             .Message = "Backup der Anwendung wird angelegt.",
                             .Progress = 20})

    ' The yyyyMMddHHmmss timestamp makes each backup name distinct down to the second.
    My.Computer.FileSystem.CopyFile(My.Settings.FrontendDb, My.Computer.FileSystem.CombinePath(backupDir, "backup\frontend_copy_" & DateTime.Now.ToString("yyyyMMddHHmmss") & ".jalnelin"), True)


    TraceHelper.WriteTrace("Replace the current quararex frontend db with the new one.")
    RaiseEvent OperationProgress(Me, New UpdateManagerEventArgs With {
                             .Message = "Anwendung wird durch neue Version ersetzt.",
                             .Progress = 40})

    ' Overwrite is True, so the installed frontend is replaced in place and the backup above is
    ' the only remaining copy of the old version.
    My.Computer.FileSystem.CopyFile(My.Computer.FileSystem.CombinePath(LocalUpdatePath, FrontendDbName), My.Settings.FrontendDb, True)


    TraceHelper.WriteTrace("Make a copy (for security) of the current quararex backend db in ./Backend/Backup folder.")
    RaiseEvent OperationProgress(Me, New UpdateManagerEventArgs With {
                            .Message = "Backup der aktuellen Werkverzeichnisdatenbank wird angelegt.",
                            .Progress = 60})

    ' The backend backup goes under LocalBackendPath, not beside the configured backend file.
    My.Computer.FileSystem.CopyFile(My.Settings.BackendDb, My.Computer.FileSystem.CombinePath(LocalBackendPath, "backup\backend_copy_" & DateTime.Now.ToString("yyyyMMddHHmmss") & ".accdb"), True)


    TraceHelper.WriteTrace("Update backend database.")
    RaiseEvent OperationProgress(Me, New UpdateManagerEventArgs With {
                           .Message = "Werkverzeichnisdatenbank wird aktualisiert...",
                           .Progress = 80})

    UpdateBackendDb()

    RaiseEvent OperationEnd(Me, New UpdateManagerEventArgs With {
                         .Message = "Update erfolgreich abgeschlossen!",
                         .Progress = 100})

  End Sub



	''' <summary>
	''' Links the backend into the frontend database, applies backend version steps until none
	''' remain, then refreshes report data.
	''' </summary>
	Private Sub UpdateBackendDb()

		Using dm As New DataManager(My.Settings.FrontendDb)

			' link current and presumably new backend db
			TraceHelper.WriteTrace("Linking backend database " & My.Settings.BackendDb)
			dm.LinkBackend(My.Settings.BackendDb)

			' Each pass reads the backend version afresh, so the loop ends only when
			' BackendUpdateIsAvailable returns False.
			While dm.BackendUpdateIsAvailable(My.Settings.BackendDb)
        dm.UpdateVersion(DataUtility.GetBackendVersion(My.Settings.BackendDb), My.Settings.BackendDb)
      End While

			dm.UpdateReportData()

		End Using

	End Sub


End Class


''' <summary>
''' Carries the status text and the 0 to 100 progress value for the three UpdateManager events.
''' </summary>
Public Class UpdateManagerEventArgs
	Inherits EventArgs
  Public Property Message As String
  Public Property Progress As Integer
End Class
