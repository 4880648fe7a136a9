' Runs a main window whose load step awaits Start(False) and closes the form if that returns
' False. Otherwise it fills the frontend path box, the backend status label and the licence boxes.
' Each button or menu handler is a separate action: it reads My.Settings (FrontendDb, BackendDb,
' DevMode, Language), opens a DataManager or a dialog, and reports the result or any exception in
' a message box. Licence state is kept in LicenceKey, UpdatePermitted and DemoMode through one
' shared MinoLor.Licence instance. New or duplicated backends are made by copying an .accdb file
' together with the HyperlinkBase folder that sits beside it.
Imports System.Globalization
Imports System.Threading

Public Class FormMain
    ''' <summary>
    ''' CheckLicence reads whatever value ReadLicenceKey last stored here.
    ''' </summary>
    Public LicenceKey As String
    ''' <summary>
    ''' Both flags start in the restricted state, and only CheckLicence sets the licensed state,
    ''' when the key is valid and not expired.
    ''' </summary>
    Public UpdatePermitted As Boolean = False
    Public DemoMode As Boolean = True
    ''' <summary>
    ''' Key lookup, validation and expiry checks in this form all go through this single instance.
    ''' </summary>
    Private Licence As New MinoLor.Licence

    Private Sub FormMain_FormClosing(sender As Object, e As FormClosingEventArgs) Handles Me.FormClosing

    End Sub

    ''' <summary>
    ''' Resets both flags first, so an earlier licensed state never survives a failed or expired
    ''' check. An invalid key opens the licence dialog, an expired key only offers it, and a valid
    ''' key sets the licensed state. It returns True on every path, so only the flags tell the
    ''' outcomes apart. A key entered through EditLicenceKey here does not rerun the check, so the
    ''' flags keep the values set before the dialog opened.
    ''' </summary>
    Private Function CheckLicence() As Boolean
        Dim Message As String = ""

        UpdatePermitted = False
        DemoMode = True

        If Licence.IsValidQuararexKey(LicenceKey, Message) Then
            ' An expired key leaves the demo flags from the top in place, and answering Yes only
            ' opens the dialog.
            If Licence.QuararexLicenceHasExpired(LicenceKey) Then
                'Lizenzschlüssel ist abgelaufen
                If MsgBox("Ihre quararex-Lizenz war zeitlich beschränkt und ist abgelaufen." & vbNewLine & vbNewLine & "Möchten Sie einen gültigen Lizenzschlüssel eingeben?" & vbNewLine & "Andernfalls wird quararex nun im Demomodus gestartet.", vbQuestion + vbYesNo, My.Settings.AppName) = MsgBoxResult.Yes Then
                    EditLicenceKey()
                End If
            Else
                'Lizenzschlüssel gültig
                UpdatePermitted = True
                DemoMode = False

                ' Example: a key of a non-FULL edition with 12 days left shows the reminder with
                ' 12, while a FULL edition never gets it, whatever the day count. And evaluates
                ' both operands, so the edition lookup runs even when the days test is False.
                If (Licence.QuararexLicenceExpirationDays(LicenceKey) < 30) And (Licence.GetEditionFromQuararexKey(LicenceKey) <> MinoLor.StarterType.FULL) Then
                    'Lizenzschlüssel gültig, aber bald am Ablaufen
                    If MsgBox("Ihre quararex-Lizenz läuft in " & Licence.QuararexLicenceExpirationDays(LicenceKey) & " Tag(en) ab." & vbNewLine & vbNewLine & "Möchten Sie nun einen neuen Lizenzschlüssel eingeben?", vbQuestion + vbYesNo, My.Settings.AppName) = MsgBoxResult.Yes Then
                        EditLicenceKey()
                    End If
                End If

                Return True
            End If
        Else
            'Lizenzprobleme aufgetreten
            EditLicenceKey()
        End If

        Return True
    End Function

    ''' <summary>
    ''' Passes the locals so GetVolumeInfo can fill them. The message shows only the serial number
    ''' and the file system name; the volume name, maximum component length and flags are read but
    ''' never shown.
    ''' </summary>
    Private Sub ButtonDriveInfo_Click(sender As System.Object, e As System.EventArgs) Handles ButtonDriveInfo.Click
        Dim VolumeNameBuffer As String = String.Empty
        Dim VolumeSerialNumber As Integer
        Dim FileSysNameBuffer As String = String.Empty

        Dim MaximumComponentLength As UInt32
        Dim FileSysFlags As UInt32

        ' The message text repeats this drive literal instead of using the variable, so the two
        ' must be changed together.
        Dim RootPathName As String = "C:\"

        MinoLor.modVolumeInfo.GetVolumeInfo(RootPathName, VolumeNameBuffer, VolumeSerialNumber, MaximumComponentLength, FileSysFlags, FileSysNameBuffer)

        MessageBox.Show("Drive: C:\" & vbNewLine _
                        & "SerialNumber: " & VolumeSerialNumber & vbNewLine _
                        & "FileSystem name: " & FileSysNameBuffer, ProductName, MessageBoxButtons.OK, MessageBoxIcon.Information)
    End Sub

    ''' <summary>
    ''' Maps the checked radio button to an AccessVersion for StartQuararex. If none is checked it
    ''' falls back to Access2013, the same as that option. Any exception from the start is shown
    ''' rather than leaving the click handler.
    ''' </summary>
    Private Sub ButtonStartQuararex_Click(sender As System.Object, e As System.EventArgs) Handles ButtonStartQuararex.Click
        Try
            If RadioButtonAccess2003.Checked Then
                StartQuararex(AccessVersion.Access2003)
            ElseIf RadioButtonAccess2007.Checked Then
                StartQuararex(AccessVersion.Access2007)
            ElseIf RadioButtonAccess2010.Checked Then
                StartQuararex(AccessVersion.Access2010)
            ElseIf RadioButtonAccess2013.Checked Then
                StartQuararex(AccessVersion.Access2013)
            ElseIf RadioButtonAccess2016.Checked Then
                StartQuararex(AccessVersion.Access2016)
            Else
                StartQuararex(AccessVersion.Access2013)
            End If
        Catch ex As Exception
            MessageBox.Show(ex.Message, ProductName, MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    ''' <summary>
    ''' Loads the key through the frontend database named in settings and LocalDbFullPath, stores it
    ''' for CheckLicence, and mirrors the key, its GUID and the serial number into the text boxes.
    ''' Exceptions are not caught here: FormMain_Load ignores them and EditLicenceKey shows them.
    ''' </summary>
    Private Sub ReadLicenceKey()
        LicenceKey = Licence.GetQuararexKey(My.Settings.FrontendDb, LocalDbFullPath)

        txtLicenceGUID.Text = Licence.GetQuararexKeyGUID(LocalDbFullPath)
        txtLicenceKey.Text = LicenceKey
        txtQuararexSerialNumber.Text = Licence.GetQuararexSerialNumber()
    End Sub

    Private Sub cmdReadLicenseKey_Click(sender As System.Object, e As System.EventArgs)
        ReadLicenceKey()
    End Sub

    Private Sub ButtonSaveFrontendDatabase_Click(sender As System.Object, e As System.EventArgs) Handles ButtonSaveFrontendDatabase.Click
        Try
            ' Only the trimmed text is saved. Later actions pick it up through
            ' My.Settings.FrontendDb, but nothing already loaded on the form is refreshed.
            My.Settings.FrontendDb = TextBoxFrontendDatabase.Text.Trim
            My.Settings.Save()
            MessageBox.Show("Saved in app.config file!", ProductName, MessageBoxButtons.OK, MessageBoxIcon.Information)
        Catch ex As Exception
            MessageBox.Show(ex.Message, ProductName, MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    Private Sub ButtonReadOptionValue_Click(sender As System.Object, e As System.EventArgs) Handles ButtonReadOptionValue.Click
        Try
            Dim OptionValue As String

            ' Built from the saved setting, not from the text box, so a path that was edited but
            ' not saved is not used here.
            Dim db As New MinoLor.Data.Frontend.DataManager(My.Settings.FrontendDb)
            OptionValue = db.GetOptionQuararex(TextBoxOptionName.Text.Trim)

            MessageBox.Show(TextBoxOptionName.Text.Trim() & ": " & OptionValue, ProductName, MessageBoxButtons.OK, MessageBoxIcon.Information)
        Catch ex As Exception
            MessageBox.Show(ex.Message, ProductName, MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    Private Sub ButtonTestUpdateVersion_Click(sender As System.Object, e As System.EventArgs) Handles ButtonTestUpdateVersion.Click
        ' The wait cursor is restored in Finally, so it is reset even if the dialog throws.
        Cursor = Cursors.WaitCursor

        Try
            ' FormTest is the default instance; disposing it after the modal dialog closes makes
            ' the next access create a fresh form.
            FormTest.ShowDialog()
            FormTest.Dispose()
        Catch ex As Exception
            MessageBox.Show(ex.Message, ProductName, MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            Cursor = Cursors.Default
        End Try
    End Sub

    Private Sub ButtonFormLicenceKey_Click(sender As System.Object, e As System.EventArgs) Handles ButtonFormLicenceKey.Click
        EditLicenceKey()
    End Sub

    ''' <summary>
    ''' Reads IsLicenceKeyValid before disposing the default instance, because a read after Dispose
    ''' would reach a newly created form. It then reloads the key so LicenceKey and the boxes match
    ''' what the dialog stored. Any exception leaves the result False and is shown in a message box.
    ''' </summary>
    Private Function EditLicenceKey() As Boolean
        Dim RetVal As Boolean = False

        Try
            Cursor = Cursors.WaitCursor
            FormLicence.ShowDialog()
            RetVal = FormLicence.IsLicenceKeyValid
            FormLicence.Dispose()

            ReadLicenceKey()
        Catch ex As Exception
            MessageBox.Show(ex.Message, ProductName, MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            Cursor = Cursors.Default
        End Try

        Return RetVal
    End Function

    ''' <summary>
    ''' Builds the culture from My.Settings.Language and falls back to de-DE when that name cannot
    ''' be turned into a culture. The default settings apply to threads created later, and the
    ''' CurrentThread settings apply to the UI thread itself.
    ''' </summary>
    Private Sub SetLanguage()
        Dim culture As CultureInfo

        Try
            culture = CultureInfo.CreateSpecificCulture(My.Settings.Language)
        Catch ex As Exception
            culture = CultureInfo.CreateSpecificCulture("de-DE")
        End Try

        CultureInfo.DefaultThreadCurrentCulture = culture
        CultureInfo.DefaultThreadCurrentUICulture = culture

        Thread.CurrentThread.CurrentUICulture = culture
        Thread.CurrentThread.CurrentCulture = culture

        ' Rebuilds the designer-made controls under the new culture. Anything set on controls
        ' after startup, such as the boxes filled at load, is lost and must be set again.
        Controls.Clear()
        InitializeComponent()
    End Sub

    Private Sub cmdSetQuararexKey_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)

    End Sub

    Private Sub UpdateBackendDbLabel()
        ' Reads the backend path from settings on each call, so call this after anything that
        ' changes My.Settings.BackendDb.
        StatusLabelBackend.Text = "Backend: " & My.Settings.BackendDb & " (" & MinoLor.Data.DataUtility.GetBackendGUID(My.Settings.BackendDb) & ")"
    End Sub

    Private Sub LicenceKeyToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles LicenceKeyToolStripMenuItem.Click
        Try
            EditLicenceKey()
        Catch ex As Exception
            MessageBox.Show(ex.Message, ProductName, MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    Private Sub cmdKeyCheck_Click(sender As Object, e As EventArgs)

    End Sub


    ''' <summary>
    ''' Reads the encrypted version option, using the Dev variant when DevMode is set. It decrypts
    ''' the value with the option name as the second argument and shows the plain text. Using
    ''' disposes the DataManager even if decryption throws, but the exception is not caught in this
    ''' method.
    ''' </summary>
    Private Sub Button1_Click(sender As Object, e As EventArgs) Handles Button1.Click
        Using db = New MinoLor.Data.Frontend.DataManager(My.Settings.FrontendDb)
            If My.Settings.DevMode Then
                MsgBox(MinoLor.Encryption.DecryptString2(db.GetOptionQuararex("WwwVersionINIDev"), "WwwVersionINIDev"))
            Else
                MsgBox(MinoLor.Encryption.DecryptString2(db.GetOptionQuararex("WwwVersionINI"), "WwwVersionINI"))
            End If
        End Using
    End Sub

    Private Sub QueryDatabaseToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles QueryDatabaseToolStripMenuItem.Click
        Try
            ' Passing Me makes this form the owner of the query dialog.
            FormQuery.ShowDialog(Me)
            FormQuery.Dispose()
        Catch ex As Exception
            MessageBox.Show(ex.Message, ProductName, MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    Private Sub DisableDevModeToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles DisableDevModeToolStripMenuItem.Click
        Try
            ' The setting is saved before the question, so DevMode stays off at the next start
            ' even if the restart is declined.
            My.Settings.DevMode = False
            My.Settings.Save()

            If MessageBox.Show("DevMode disabled. Restart now?", ProductName, MessageBoxButtons.YesNo, MessageBoxIcon.Question) = DialogResult.Yes Then
                Application.Restart()
            End If
        Catch ex As Exception
            MinoLor.TraceHelper.WriteTraceException(ex, 0)
            MessageBox.Show(ex.Message, ProductName, MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    Private Sub AboutToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles AboutToolStripMenuItem.Click
        Try
            ' Puts this program's version next to the version and load path of the MinoLor
            ' assembly, showing which library copy is in use.
            Dim utils As New MinoLor.Utils
            Dim InfoText As New System.Text.StringBuilder
            InfoText.AppendLine("Environment info:" & vbNewLine)
            InfoText.AppendLine("QuadeRia: " & Me.ProductVersion)
            InfoText.AppendLine("MinoLor: " & utils.GetAssemblyVersion())
            InfoText.AppendLine("MinoLor path: " & utils.GetAssemblyPath())

            MessageBox.Show(InfoText.ToString(), ProductName, MessageBoxButtons.OK, MessageBoxIcon.Information)
        Catch ex As Exception
            MinoLor.TraceHelper.WriteTraceException(ex, 0)
            MessageBox.Show(ex.Message, ProductName, MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    Private Sub SyncToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles SyncToolStripMenuItem.Click
        ' Using creates a new FormSync on each click and disposes it after the modal dialog,
        ' instead of relying on a default instance.
        Using fs As New FormSync
            fs.ShowDialog()
        End Using
    End Sub

    ''' <summary>
    ''' Copies the template backend at EmptyBackendDbFullPath to the chosen file, then copies the
    ''' HyperlinkBase folder beside the template into the chosen directory. It stops if that
    ''' directory already holds a HyperlinkBase, so existing data there is never merged with the
    ''' template. Exceptions are not caught in this method.
    ''' </summary>
    Private Sub btnNewEmptyBackend_Click(sender As Object, e As EventArgs) Handles btnNewEmptyBackend.Click
        Dim EmptyBackendFilename As String = EmptyBackendDbFullPath
        Using sfd As New SaveFileDialog
            sfd.Title = "Create a new Quararex backend database"
            sfd.Filter = "Access database|*.accdb"
            sfd.InitialDirectory = Environment.GetFolderPath(Environment.SpecialFolder.MyDocuments)
            sfd.FileName = "new_backend"
            sfd.DefaultExt = "accdb"

            If sfd.ShowDialog = Windows.Forms.DialogResult.Cancel Then
                Return
            End If

            If Not String.IsNullOrEmpty(sfd.FileName) Then
                Dim hyperlink_base_target As String = IO.Path.Combine(IO.Path.GetDirectoryName(sfd.FileName), "HyperlinkBase")
                If My.Computer.FileSystem.DirectoryExists(hyperlink_base_target) Then
                    MessageBox.Show(MinoLor.TranslationHelper.Translate("Der von Ihnen gewählte Pfad enthält bereits eine HyperlinkBase mit Daten, weswegen hier keine neue Datenbankstruktur erstellt werden kann. Bitte wiederholen Sie den Vorgang und wählen Sie einen anderen Pfad aus."), Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Warning)
                    Exit Sub
                Else
                    Using SourceStream As IO.FileStream = IO.File.OpenRead(EmptyBackendFilename)
                        ' OpenFile creates the chosen file or replaces its contents, after the
                        ' dialog's usual overwrite prompt.
                        Using DestinationStream As IO.FileStream = sfd.OpenFile
                            SourceStream.CopyTo(DestinationStream)
                        End Using
                    End Using

                    Dim hyperlink_base As String = IO.Path.Combine(IO.Path.GetDirectoryName(EmptyBackendFilename), "HyperlinkBase")
                    ' The target folder was checked as absent above, so overwrite True does not
                    ' replace any existing HyperlinkBase data.
                    My.Computer.FileSystem.CopyDirectory(hyperlink_base, hyperlink_base_target, True)
                    MessageBox.Show(String.Format(MinoLor.TranslationHelper.Translate("Eine neue Datenbank wurde erfolgreich im Verzeichnis {0} angelegt."), sfd.FileName), Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Information)
                End If
            End If
        End Using
    End Sub

    Private Sub btnChangeBackend_Click(sender As Object, e As EventArgs) Handles btnChangeBackend.Click
        Try
            ChangeBackendForm.ShowDialog()
            ChangeBackendForm.Dispose()

            ' Refreshed after the dialog so a backend picked there shows in the status bar at
            ' once.
            UpdateBackendDbLabel()
        Catch ex As Exception
            MessageBox.Show(ex.Message, ProductName, MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    ''' <summary>
    ''' Links the backend to the frontend first, then asks whether an update exists. It reports the
    ''' current version and stops when none does, and otherwise asks for confirmation. Exit Sub
    ''' inside Try still runs Finally, so the cursor is reset on every path.
    ''' </summary>
    Private Sub btnUpdateBackend_Click(sender As Object, e As EventArgs) Handles btnUpdateBackend.Click
        Try
            Cursor = Cursors.WaitCursor

            Using db = New MinoLor.Data.Frontend.DataManager(My.Settings.FrontendDb)
                db.LinkBackend(My.Settings.BackendDb)

                If Not db.BackendUpdateIsAvailable(My.Settings.BackendDb) Then
                    'No new update is available
                    MessageBox.Show("Backend database already updated." & vbNewLine & "Current backend version: " & MinoLor.Data.DataUtility.GetBackendVersion(My.Settings.BackendDb), ProductName, MessageBoxButtons.OK, MessageBoxIcon.Information)
                    Exit Sub
                Else
                    If MessageBox.Show("Current backend version: " & MinoLor.Data.DataUtility.GetBackendVersion(My.Settings.BackendDb) & vbNewLine & "The backend database will be updated. Are you sure?", ProductName, MessageBoxButtons.YesNo, MessageBoxIcon.Question) = DialogResult.No Then
                        Exit Sub
                    End If
                End If

                ' Applies one step per pass and reads the backend version again before each
                ' UpdateVersion call. Example: a backend two steps behind goes round twice, each
                ' time passing the version it has just read, so the steps are applied in order.
                While db.BackendUpdateIsAvailable(My.Settings.BackendDb)
                    db.UpdateVersion(MinoLor.Data.DataUtility.GetBackendVersion(My.Settings.BackendDb), My.Settings.BackendDb)
                End While

                MessageBox.Show("Backend database updated at version " & MinoLor.Data.DataUtility.GetBackendVersion(My.Settings.BackendDb), ProductName, MessageBoxButtons.OK, MessageBoxIcon.Information)
            End Using
        Catch ex As Exception
            MessageBox.Show(ex.Message, ProductName, MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            Cursor = Cursors.Default
        End Try
    End Sub

    ''' <summary>
    ''' Uses the same copy procedure as creating an empty backend, but the source is the current
    ''' backend from My.Settings.BackendDb together with its sibling HyperlinkBase folder.
    ''' </summary>
    Private Sub btnDuplicateCurrentBackend_Click(sender As Object, e As EventArgs) Handles btnDuplicateCurrentBackend.Click
        Using sfd As New SaveFileDialog
            sfd.Title = "Save the duplicated backend database"
            sfd.Filter = "Access database|*.accdb"
            sfd.InitialDirectory = Environment.GetFolderPath(Environment.SpecialFolder.MyDocuments)
            sfd.FileName = "duplicate_backend"
            sfd.DefaultExt = "accdb"

            If sfd.ShowDialog = Windows.Forms.DialogResult.Cancel Then
                Return
            End If

            ' A locked file or a missing HyperlinkBase folder is reported like the other errors here.
            Try
                If Not String.IsNullOrEmpty(sfd.FileName) Then
                    Dim hyperlink_base_target As String = IO.Path.Combine(IO.Path.GetDirectoryName(sfd.FileName), "HyperlinkBase")
                    If My.Computer.FileSystem.DirectoryExists(hyperlink_base_target) Then
                        MessageBox.Show(MinoLor.TranslationHelper.Translate("Der von Ihnen gewählte Pfad enthält bereits eine HyperlinkBase mit Daten, weswegen hier keine neue Datenbankstruktur erstellt werden kann. Bitte wiederholen Sie den Vorgang und wählen Sie einen anderen Pfad aus."), Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Warning)
                        Exit Sub
                    Else
                        Using SourceStream As IO.FileStream = IO.File.OpenRead(My.Settings.BackendDb)
                            Using DestinationStream As IO.FileStream = sfd.OpenFile
                                SourceStream.CopyTo(DestinationStream)
                            End Using
                        End Using

                        Dim hyperlink_base As String = IO.Path.Combine(IO.Path.GetDirectoryName(My.Settings.BackendDb), "HyperlinkBase")
                        My.Computer.FileSystem.CopyDirectory(hyperlink_base, hyperlink_base_target, True)
                        MessageBox.Show(String.Format(MinoLor.TranslationHelper.Translate("Die aktuelle Datenbank wurde erfolgreich in das Verzeichnis {0} dupliziert."), sfd.FileName), Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Information)
                    End If
                End If
            Catch ex As Exception
                MessageBox.Show(ex.Message, ProductName, MessageBoxButtons.OK, MessageBoxIcon.Error)
            End Try
        End Using
    End Sub

    ''' <summary>
    ''' As an Async Sub it frees the UI thread while Start runs. If Start returns False the form
    ''' closes before any field is filled.
    ''' </summary>
    Private Async Sub FormMain_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Try
            Dim ok As Boolean = Await Start(False)
            If Not ok Then
                Close()
                Exit Sub
            End If

            TextBoxFrontendDatabase.Text = My.Settings.FrontendDb
            UpdateBackendDbLabel()

            Try
                ' A failed licence read is ignored so the form still opens with empty licence
                ' boxes.
                ReadLicenceKey()
            Catch ex As Exception
                'do nothing
            End Try

            ' Updates the backend label a second time, after the licence read.
            UpdateBackendDbLabel()
        Catch ex As Exception
            ' Any other failure during load is shown, and then the form closes.
            MessageBox.Show(ex.Message, ProductName, MessageBoxButtons.OK, MessageBoxIcon.Error)
            Close()
        End Try
    End Sub
End Class
