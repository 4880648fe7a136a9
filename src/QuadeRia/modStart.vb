Imports MinoLor
Imports MinoLor.TranslationHelper
Imports MinoLor.Data
Imports MinoLor.Data.Local
Imports MinoLor.Data.Frontend

Module modStart
    Public Property UpdatePermitted As Boolean

    ''' <summary>
    ''' Copies the local db with "SetQuararexValue" to the Localappdata-path
    ''' </summary>
    Public Sub CreateLocalDb()

        ' The copy happens only when the file is absent, so an existing local db with its stored
        ' settings and registration data is never replaced.
        If Not My.Computer.FileSystem.FileExists(LocalDbFullPath) Then
            My.Computer.FileSystem.CopyFile(
                My.Computer.FileSystem.CombinePath(My.Computer.FileSystem.CurrentDirectory, "Local/quararexlocal.accdb"),
                LocalDbFullPath,
                True)
        End If

    End Sub


    ''' <summary>
    ''' Checks whether the connected front end database exists and matches the one specified with the settings.
    ''' If the file is not found, tries restoring it by extracting it from the compressed file in the subfolder &quot;Frontend&quot;
    ''' of the app path.
    ''' If the database already existed, the last compact is checked and the database will be compacted if the user-defined time has passed.
    ''' </summary>
    Public Function CheckFrontendDb() As Boolean
        Dim appPath As String = IO.Path.GetDirectoryName(Application.ExecutablePath)
        Dim frontendDbPath As String = My.Computer.FileSystem.CombinePath(appPath, "Frontend\" & FrontendDbNameDefault)

        ' The path is always rebuilt from the executable folder, so a moved installation corrects
        ' the stored setting.
        If Not My.Settings.FrontendDb = frontendDbPath Then
            My.Settings.FrontendDb = frontendDbPath
            My.Settings.Save()
        End If

        If Not My.Computer.FileSystem.FileExists(frontendDbPath) Then
            Try
                ' Restore errors are swallowed; the existence check below decides the result and
                ' reports the missing file.
                RestoreFrontendDb(My.Computer.FileSystem.CombinePath(appPath, "Frontend\" & CompactedFrontendDbNameDefault))
            Catch ex As Exception

            End Try

            If Not My.Computer.FileSystem.FileExists(frontendDbPath) Then
                Windows.Forms.MessageBox.Show(String.Format(Translate("Die Frontend-Datenbank {0} existiert nicht."), frontendDbPath), _
                                              Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Error)
                Return False
            End If
        Else
            Try
                If Today.Subtract(My.Settings.LastFrontendCompact).TotalDays >= My.Settings.FrontendCompactIntervalDays Then
                    ' date is older than today - My.Settings.CompactInterval
                    ' compact the frontend database
                    DataUtility.CompactDatabase(frontendDbPath)
                    ' The date is stored only after a successful compact, so a failed compact is
                    ' retried at the next start. Example: last compact on the 1st with an interval
                    ' of 7 compacts from the 8th on; an interval of 0 compacts at every start.
                    My.Settings.LastFrontendCompact = Today.ToShortDateString
                    TraceHelper.WriteTrace("Frontend database """ & frontendDbPath & """ has been compacted.", TraceHelper.TraceSeverity.Success)
                End If

            Catch ex As Exception
                ' Compact errors are shown but never stop the start; the function still returns
                ' True.
                MessageBox.Show(ex.Message, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Error)
                TraceHelper.WriteTraceException(ex)
            End Try
        End If

        Return True ' frontend database is checked successfully.
    End Function

    ''' <summary>
    ''' Checks if the back end database is linked with the front end database.
    ''' </summary>
    Public Function CheckBackendDb(ByVal linkWithFrontend As Boolean) As Boolean
        Dim defaultBackendDb As String = DefaultBackendDbFullPath

        Dim backendDatabasePath As String
        '
        ' get the connect database in Access front end db;
        ' compare it with the stored app setting;
        ' validate the backend path;
        ' if necessary start the backend chooser
        '
        Using da = New Frontend.DataManager(My.Settings.FrontendDb)
            ' The table link inside the front end decides; the setting is synced to it, never the
            ' reverse.
            backendDatabasePath = da.GetLinkedBackend()
            TraceHelper.WriteTrace(String.Format("CheckBackendDb: linked backend db (from frontend): {0}", backendDatabasePath))

            ' Saving only on change avoids rewriting the settings file at every start.
            If Not My.Settings.BackendDb = backendDatabasePath Then
                ' if they are different then store the new account db key in the settings
                My.Settings.BackendDb = backendDatabasePath
                My.Settings.Save()
                TraceHelper.WriteTrace(String.Format("CheckBackendDb: linked backend db {0} saved in app setting.", backendDatabasePath))
            End If
        End Using

        If Not My.Computer.FileSystem.FileExists(backendDatabasePath) Then
            ' if the account db in Access does not exist on disk
            TraceHelper.WriteTrace(String.Format("CheckBackendDb: backend db {0} not found.", backendDatabasePath))

            Select Case MessageBox.Show( _
                        String.Format(Translate("Möchten Sie als Werkverzeichnis die Standarddatenbank ""{0}"" verwenden?" & vbNewLine & vbNewLine & _
                                      "Klicken Sie auf Nein, wenn Sie ein anderes Werkverzeichnis auswählen möchten."), defaultBackendDb), Application.ProductName, _
                       MessageBoxButtons.YesNo, MessageBoxIcon.Question)

                Case DialogResult.Yes
                    ' the user wants to use the default database
                    My.Settings.BackendDb = defaultBackendDb
                    My.Settings.Save()
                    Using mgr = New Frontend.DataManager(My.Settings.FrontendDb)
                        ' Create local link
                        mgr.LinkBackend(defaultBackendDb)
                        TraceHelper.WriteTrace(
                            String.Format("CheckBackendDb: linked frontend {0} to backend {1}", _
                                          My.Settings.FrontendDb, defaultBackendDb))
                    End Using
                    Return True

                Case Else
                    ' the user wants to choose another account-db (return code = No)
                    '
                    Using ldb = New LocalDb(LocalDbFullPath)
                        ' The default path is stored in the local db before the chooser opens.
                        ldb.InsertLastBackend(defaultBackendDb)
                    End Using

                    ChangeBackendForm.Text = Translate("Wählen Sie die Werkverzeichnisdatenbank aus")
                    ChangeBackendForm.ShowDialog()
                    ' Only OK lets startup continue. Cancel or an invalid choice returns False and
                    ' startup stops.
                    If ChangeBackendForm.DialogResult = DialogResult.OK Then
                        ChangeBackendForm.Dispose()
                    Else
                        ' das Form wurde abgebrochen oder eine ungültige Datei gewählt
                        MessageBox.Show(Translate("Ihre Auswahl ist ungültig - quararex kann nicht gestartet werden."), _
                                        Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Error)
                        ChangeBackendForm.Dispose()
                        Return False
                    End If
            End Select

        Else
            ' the connected account path exists.
            ' check if it's compatible with the runtime version
            '
            Using da = New Frontend.DataManager(My.Settings.FrontendDb)
                If da.BackendUpdateIsAvailable(backendDatabasePath) Then
                    MessageBox.Show(Translate("Version der ausgewählten Datenbank: ") & _
                                    DataUtility.GetBackendVersion(backendDatabasePath) & vbNewLine & _
                                    Translate("Die Datenbank muss vor dem Einbinden aktualisiert werden."), _
                                    Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Information)
                    ' Each pass rereads the backend version and applies one update step, so
                    ' several pending versions are applied in order until none remains.
                    Do While da.BackendUpdateIsAvailable(backendDatabasePath)
                        da.UpdateVersion(DataUtility.GetBackendVersion(backendDatabasePath), backendDatabasePath)
                    Loop
                    ' A backend that was just updated is always relinked, even when the caller
                    ' passed False.
                    linkWithFrontend = True
                End If

                If linkWithFrontend Then
                    da.LinkBackend(backendDatabasePath)
                    TraceHelper.WriteTrace(
                           String.Format("CheckBackendDb: linked frontend {0} to backend {1}", _
                                         My.Settings.FrontendDb, backendDatabasePath))
                End If

            End Using
            '
            ' check if the backend database must be compacted and do it if necessary
            Try
                If Today.Subtract(My.Settings.LastBackendCompact).TotalDays >= My.Settings.BackendCompactIntervalDays Then
                    ' date is older than today - My.Settings.CompactInterval
                    ' compact the backend database
                    DataUtility.CompactDatabase(backendDatabasePath)
                    ' Same rule as the front end, with its own date setting. Failures are reported
                    ' and startup continues.
                    My.Settings.LastBackendCompact = Today.ToShortDateString
                    TraceHelper.WriteTrace("Backend database """ & backendDatabasePath & """ has been compacted.", TraceHelper.TraceSeverity.Success)
                End If
            Catch ex As Exception
                MessageBox.Show(String.Format(Translate("Die Werkverzeichnisdatenbank ""{0}"" kann nicht komprimiert werden.") & _
                    vbNewLine & Translate("Fehlermeldung: {1}"), backendDatabasePath, ex.Message), _
                                Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Error)
                TraceHelper.WriteTraceException(ex)
            End Try
        End If

        Return True

    End Function


    ''' <summary>
    ''' Reads and returns the registration data from the local db built with "SetQuararexValue"
    ''' </summary>
    Private Function GetLicenceKey() As String
        Return (New Licence).GetQuararexKey(My.Settings.FrontendDb, LocalDbFullPath)
    End Function

    ''' <summary>
    ''' Reads and returns the registration data from the local db encrypted
    ''' </summary>
    Private Function GetLicenceKeyEncrypted() As String
        Return (New Licence).GetQuararexKeyEncrypted(LocalDbFullPath)
    End Function


    ''' <summary>
    ''' Lets the user enter the correct key information.
    ''' </summary>
    Private Function EditLicenceKey() As Boolean
        Dim result As Boolean = False
        Try
            ' FormLicence is the default form instance. After Dispose, the next access creates a
            ' fresh one, so the dialog starts clean each time.
            FormLicence.ShowDialog()
            result = FormLicence.IsLicenceKeyValid
            ' Updates are allowed only with a valid, non-demo key. If the dialog throws,
            ' UpdatePermitted keeps its value and False is returned.
            UpdatePermitted = (FormLicence.IsLicenceKeyValid AndAlso Not FormLicence.IsDemoKey)

            FormLicence.Dispose()
        Catch ex As Exception
            MessageBox.Show(ex.Message, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try

        Return result
    End Function


    ''' <summary>
    ''' Checks the license key and edits it if necessary.
    ''' </summary>
    ' ReSharper disable once UnusedMember.Local
    Private Function CheckLicence_copy() As Boolean
        Dim licence = New Licence()

        Dim tagLicenceKey As String = ""
        Dim defaultLicenceKey As String = GetLicenceKey()

        If licence.IsValidQuararexKey(defaultLicenceKey, tagLicenceKey) Then ' the current key is valid
            If licence.QuararexLicenceHasExpired(defaultLicenceKey) Then ' the current key has expired
                Select Case MsgBox("Ihre quararex-Lizenz war zeitlich beschränkt und ist abgelaufen." & vbNewLine & vbNewLine & _
                                   "Möchten Sie einen gültigen Lizenzschlüssel eingeben?" & vbNewLine & _
                                   "Andernfalls wird quararex nun im Demomodus gestartet.", _
                                   MsgBoxStyle.Question Or MsgBoxStyle.YesNo, My.Settings.AppName)
                    Case MsgBoxResult.Yes
                        ' enter the correct license key
                        CheckLicence_copy = EditLicenceKey()
                    Case MsgBoxResult.No

                End Select
            Else
                UpdatePermitted = licence.IsUpdatePermitted(defaultLicenceKey)
                If licence.QuararexLicenceExpirationDays(defaultLicenceKey) < 30 And _
                    licence.GetEditionFromQuararexKey(defaultLicenceKey) <> QuararexEdition.NoKey Then
                    If MsgBox("Ihre quararex-Lizenz läuft in " & licence.QuararexLicenceExpirationDays(defaultLicenceKey) & _
                        " Tag(en) ab." & vbNewLine & vbNewLine & _
                        "Möchten Sie nun einen neuen Lizenzschlüssel eingeben?", MsgBoxStyle.Question Or MsgBoxStyle.YesNo, _
                        My.Settings.AppName) = MsgBoxResult.Yes Then
                        ' enter the correct license key
                        CheckLicence_copy = EditLicenceKey()
                    End If
                End If

                ' the current registration is valid
                Return True

            End If
        Else
            ' the current key is not valid, so bring up the edit dialogue
            CheckLicence_copy = EditLicenceKey()
        End If


        Return True
    End Function

    ''' <summary>
    ''' Sets the application language taken from the settings.
    ''' If an execption occurs, the German language is taken as default.
    ''' </summary>
    Public Sub SetLanguage()
        Dim culture As Globalization.CultureInfo
        Try
            ' An unknown culture name falls back to de-DE.
            culture = Globalization.CultureInfo.CreateSpecificCulture(My.Settings.Language)
        Catch ex As Exception
            culture = Globalization.CultureInfo.CreateSpecificCulture("de-DE")
        End Try

        ' The defaults cover threads started later; the current thread is set as well.
        Globalization.CultureInfo.DefaultThreadCurrentCulture = culture
        Globalization.CultureInfo.DefaultThreadCurrentUICulture = culture
        System.Threading.Thread.CurrentThread.CurrentUICulture = culture
        System.Threading.Thread.CurrentThread.CurrentCulture = culture

    End Sub

    ''' <summary>
    ''' Check GUID of the backend database and assigns a new one if there is none.
    ''' </summary>
    Public Sub CheckBackendGUIDAndLastPath()
        Dim backendGuid As String = DataUtility.GetBackendGUID(My.Settings.BackendDb)
        Dim lastPath As String = DataUtility.GetBackendLastPath(My.Settings.BackendDb)

        If String.IsNullOrEmpty(backendGuid) Then
            backendGuid = Guid.NewGuid.ToString

            DataUtility.SetBackendGUID(My.Settings.BackendDb, backendGuid)
            ' With a new GUID, the last path is written only if none is stored yet.
            If String.IsNullOrEmpty(lastPath) Then
                DataUtility.SetBackendLastPath(My.Settings.BackendDb, My.Settings.BackendDb)
            End If

        Else
            ' Paths are compared case-insensitively, as Windows paths are.
            If Not lastPath.Equals(My.Settings.BackendDb, StringComparison.OrdinalIgnoreCase) Then
                Dim result As DialogResult = MessageBox.Show( _
                    Translate("Die aktuelle Datenbank wurde anscheinend verschoben; sie befindet sich nicht mehr im ursprünglichen Verzeichnis." & vbNewLine & _
                              "Wenn Sie dieses Archiv als neue Datenbank verwenden möchten, klicken Sie bitte JA, um eine neue ID zuzuweisen." & vbNewLine & _
                              "Wenn Sie die Datenbank lediglich an einen anderen Platz verschieben möchten, klicken Sie bitte NEIN." & vbNewLine & _
                              "Soll für die aktuelle Datenbank eine neue ID erzeugt werden?"), Application.ProductName,
                    MessageBoxButtons.YesNo, MessageBoxIcon.Question)

                ' Yes treats the file as a new archive with a new ID; No keeps the ID for a plain
                ' move.
                If result = DialogResult.Yes Then
                    Dim newGUID As String = Guid.NewGuid.ToString

                    DataUtility.SetBackendGUID(My.Settings.BackendDb, newGUID)
                End If

                ' The last path is updated in both cases, so the question is asked once per move.
                DataUtility.SetBackendLastPath(My.Settings.BackendDb, My.Settings.BackendDb)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Checks if an update has already been downloaded and unzipped.
    ''' If so, it is started.
    ''' </summary>
    Private Sub CheckLocallyForUpdates()
        ' False is passed here, while Start passes True only after confirming an internet
        ' connection.
        If UpdateManager.UpdateAvailable(False) Then
            MessageBox.Show(Translate("Der Update-Vorgang wird jetzt abgeschlossen..."), Application.ProductName, _
                     MessageBoxButtons.OK, MessageBoxIcon.Information)
            FormUpdate.ShowDialog()
            FormUpdate.Dispose()
        End If
    End Sub

    ''' <summary>
    ''' Starts the Access Runtime application with the appropriate version.
    ''' </summary>
    Public Function StartQuararex(ByVal version As AccessVersion) As Integer

        Dim result As Integer
        Try
            Dim zeile As String = "tRunDB /""" & My.Settings.FrontendDb & """ /" & CInt(version)

            Dim Split, AccVers, Pfad As String
            Dim Zwischenschritt As String

            ' The built line always contains "/", so this usage message appears only if the
            ' front-end path contains "/?".
            If (InStr(zeile, "/?") Or (InStr(zeile, "/") = 0)) Then
                MsgBox("Bitte Dateipfad und Name und Access-Version angeben." & vbNewLine & "Beispiel für Access 2000:" & vbNewLine & vbNewLine & "tRunDB /""c:\Dateiname.mdb"" /9" _
                & vbNewLine & vbNewLine & "oder zur Angabe einer Arbeitsgruppendatei: " & vbNewLine & vbNewLine & "tRunDB /""c:\Dateiname.mdb"" /WRKGRP ""c:\System.mdw"" /9   ", vbOKOnly Or vbInformation)
                Exit Function
            End If

            'MDB-Pfad/Name und Access-Version ermitteln
            Split = Mid(zeile, InStr(zeile, "/") + 1)
            Split = StrReverse(Split)
            AccVers = StrReverse(Mid(Split, InStr(Split, "/") + 1))
            AccVers = Replace(AccVers, """", "")
            Pfad = cStart.PfadErmitteln(Right(zeile, InStr(StrReverse(zeile), "/") - 1))


            ' When PfadErmitteln yields "0", nothing is launched and 0 is returned.
            If Not Pfad = "0" Then
                'Access-Parameter ermitteln
                If InStr(AccVers, "WRKGRP") Then
                    Pfad = Replace(Pfad, "/NOSTARTUP", "/NOSTARTUP /WRKGRP")
                    AccVers = Replace(AccVers, """", "")
                    Zwischenschritt = Left(AccVers, InStr(AccVers, " /") - 1)
                    Zwischenschritt = Mid(Zwischenschritt, 8)
                    AccVers = Mid(AccVers, InStr(AccVers, " /") + 2)
                    Pfad = Replace(Pfad, "%1", Trim(Zwischenschritt) & """ """ & Trim(AccVers))
                Else
                    ' "%1" in the command template is replaced by the trimmed front-end path held
                    ' in AccVers.
                    Pfad = Replace(Pfad, "%1", Trim(AccVers))
                End If

                ' Collapses doubled quotes produced by the substitution into single ones.
                Pfad = Replace(Pfad, """""", """")
                ' Shell returns the process ID. On any exception the message is shown and 0 is
                ' returned.
                result = Shell(Pfad, AppWinStyle.MinimizedFocus)
            End If

        Catch ex As Exception
            MessageBox.Show(ex.Message, Application.ProductName, _
                 MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try

        Return result
    End Function

    Public Async Function CheckReportTemplatesAsync() As Task
        Using mgr = New DataManager(My.Settings.FrontendDb)
            Try
                ' Errors are shown and traced but not rethrown, so Start continues.
                Await mgr.RestoreReportTemplatesAsync(HyperlinkBasePath)

                TraceHelper.WriteTrace("CheckReportTemplates: report templates checked.")
            Catch ex As Exception
                MessageBox.Show(ex.Message, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Error)
                TraceHelper.WriteTraceException(ex)
            End Try
        End Using
    End Function

    Private Async Function CheckLicence() As Task(Of Boolean)
        Dim result As Boolean = True
        Dim licence = New Licence()

        Dim tagLicenceKey As String = ""
        Dim defaultLicenceKey As String = GetLicenceKey()

        ' Registration and blacklist checks run only for a key that passes local validation. A
        ' blacklisted licence returns False and startup stops.
        If licence.IsValidQuararexKey(defaultLicenceKey, tagLicenceKey) Then ' the current key is valid

            Await licence.CheckRegisterLicenceAsync(LocalDbFullPath)

            If Await licence.IsBlacklistedAsync(LocalDbFullPath) Then
                MessageBox.Show(
                                Translate(
                                    "Ihre Lizenz wurde gesperrt - quararex kann deswegen nicht gestartet werden. Bitte wenden Sie sich an den technischen Support!"),
                                Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                Return False
            End If

            ' On an expired key, No leaves result True, so startup continues. UpdatePermitted is
            ' left as it was unless the licence dialog sets it.
            If licence.QuararexLicenceHasExpired(defaultLicenceKey) Then ' the current key has expired
                Select Case MsgBox("Ihre quararex-Lizenz war zeitlich beschränkt und ist abgelaufen." & vbNewLine &
                                   vbNewLine &
                                   "Möchten Sie einen gültigen Lizenzschlüssel eingeben?" & vbNewLine &
                                   "Andernfalls wird quararex nun im Demomodus gestartet.",
                                   MsgBoxStyle.Question Or MsgBoxStyle.YesNo, My.Settings.AppName)
                    Case MsgBoxResult.Yes
                        ' enter the correct license key
                        result = EditLicenceKey()
                    Case MsgBoxResult.No

                End Select
            Else
                UpdatePermitted = licence.IsUpdatePermitted(defaultLicenceKey)
                ' The warning appears below 30 remaining days and never for the NoKey edition.
                If licence.QuararexLicenceExpirationDays(defaultLicenceKey) < 30 And
                   licence.GetEditionFromQuararexKey(defaultLicenceKey) <> QuararexEdition.NoKey Then
                    If _
                        MsgBox(
                            "Ihre quararex-Lizenz läuft in " & licence.QuararexLicenceExpirationDays(defaultLicenceKey) &
                            " Tag(en) ab." & vbNewLine & vbNewLine &
                            "Möchten Sie nun einen neuen Lizenzschlüssel eingeben?",
                            MsgBoxStyle.Question Or MsgBoxStyle.YesNo,
                            My.Settings.AppName) = MsgBoxResult.Yes Then
                        ' enter the correct license key
                        result = EditLicenceKey()
                    End If
                End If

                ' the current registration is valid
                Return True

            End If
        Else
            ' the current key is not valid, so bring up the edit dialogue
            result = EditLicenceKey()
        End If


        Return result
    End Function

    Public Async Function Start(ByVal runAccessApp As Boolean) As Task(Of Boolean)
        Dim ldb = New LocalDb(LocalDbFullPath)
        ' get the registration data from the local db

        If Not Await CheckLicence() Then
            Return False
        End If

        ' UpdatePermitted is set during the licence check just above.
        If UpdatePermitted Then
            Try
                Dim lastCheck As Date = ldb.GetSettingValueDate("LastUpdateCheck")
                Dim intervalDays As Integer = CInt(ldb.GetSettingValue("UpdateCheckIntervalDays"))
                If My.Settings.CheckLocallyForUpdates Then
                    ' The flag is cleared before the local install runs, so a failing install is
                    ' not retried at every start.
                    My.Settings.CheckLocallyForUpdates = False
                    CheckLocallyForUpdates()
                Else
                    ' The test is a strict "greater than", unlike the compact checks. With the
                    ' last check 10 days ago and an interval of 7, it checks online; at exactly 7
                    ' days it does not.
                    If DateTime.Now.Subtract(lastCheck).TotalDays > intervalDays Then
                        If UpdateManager.CheckForInternetConnection Then
                            If UpdateManager.UpdateAvailable(True) Then
                                ' Update is available
                                If MessageBox.Show(Translate("Eine neue Version von quararex ist verfügbar. Möchten Sie sie jetzt herunterladen und installieren?"),
                                                   Application.ProductName, MessageBoxButtons.YesNo,
                                                   MessageBoxIcon.Question) = DialogResult.Yes Then
                                    FormDownloadUpdate.ShowDialog()

                                    If FormDownloadUpdate.DialogResult = DialogResult.OK Then
                                        ' Update downloaded. Save the current DateTime in app settings and start the setup.
                                        ldb.SetSettingValueDate("LastUpdateCheck", DateTime.Now)
                                        FormDownloadUpdate.Dispose()

                                        Process.Start(My.Computer.FileSystem.CombinePath(LocalUpdateUnzippedPath, QuararexSetupExeName), "/SILENT")

                                        ' Returning False keeps the caller from starting Access
                                        ' while the silent setup runs.
                                        Return False
                                    Else
                                        ' FormDownloadUpdate was canceled
                                        FormDownloadUpdate.Dispose()
                                    End If
                                End If
                            Else
                                ' No update is available anymore, quararex can be started.
                                ldb.SetSettingValueDate("LastUpdateCheck", DateTime.Now)
                            End If
                        Else
                            ' no Internet connection, so look in local unzipped update folder to check if there is already an update to be installed.
                            CheckLocallyForUpdates()
                        End If
                    Else
                        ' the update check interval has not passed yet
                        CheckLocallyForUpdates()
                    End If

                End If

            Catch ex As Exception
                ' Update errors are reported, and startup goes on with the installed version.
                TraceHelper.WriteTraceException(ex)
                MessageBox.Show(
                    String.Format(
                        Translate("Das Update wurde wegen eines unerwarteten Fehler abgebrochen.") &
                        vbNewLine &
                        "Details: {0}", ex.Message), Application.ProductName, MessageBoxButtons.OK,
                    MessageBoxIcon.Error)
            End Try
        End If


        ' This runs after the licence and update steps and works on My.Settings.BackendDb as
        ' stored at this point.
        CheckBackendGUIDAndLastPath()


        ' check if the report templates are saved as blobs
        ' IMPORTANT - has to be done before any report print task
        Await CheckReportTemplatesAsync()

        If runAccessApp Then
            ' The launch result is ignored; Start returns True even when nothing was launched.
            StartQuararex(AccessVersion.Access2016)

        End If

        Return True

    End Function
End Module
