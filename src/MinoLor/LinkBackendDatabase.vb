' Provides a COM-visible control for choosing a backend Access database, either from a file dialog
' or from a list of recently used backends kept in a local database. It can then upgrade that
' backend, optionally relink the frontend to it, and record it as last used. The private
' _backendDatabase field holds the current choice and is shared by the property setter, the
' dialog, the radio buttons and the list. Set LocalDatabase to fill the recent list and
' FrontendDatabase before linking. The LinkStarted, LinkCompleted and LinkFailed events report how
' each link attempt turns out.
Imports System.ComponentModel
Imports System.Text
Imports System.Runtime.InteropServices
Imports MinoLor.Data

<ComClass("06562BAE-0DB1-4841-B56B-5AD2FEB36BD7"),
ComVisible(True),
ProgId("MinoLor.LinkBackendDatabase")>
Public Class LinkBackendDatabase
    ''' <summary>
    ''' Raised after LinkStarted when the attempt finishes, with the linked backend path. If the
    ''' user declines the required update, neither this event nor LinkFailed is raised.
    ''' </summary>
    Public Event LinkCompleted(sender As Object, e As LinkBackendDatabaseEventArgs)
    Public Event LinkFailed(sender As Object, e As LinkBackendDatabaseEventArgs)
    Public Event LinkStarted(sender As Object, e As LinkBackendDatabaseEventArgs)
    Private _frontendDatabase As String
    ''' <summary>
    ''' The current backend choice, rewritten by every selection path and read when linking.
    ''' </summary>
    Private _backendDatabase As String
    Private _selectionDescription As String
    Private _localDatabase As String
    Private _performRelink As Boolean

    ''' <summary>
    ''' Called during COM registration with the full registry path of the class key. The
    ''' HKEY_CLASSES_ROOT\ prefix is stripped so that, for example, "HKEY_CLASSES_ROOT\CLSID\{...}"
    ''' becomes "CLSID\{...}" and can be opened relative to ClassesRoot.
    ''' </summary>
    <ComRegisterFunction()>
    Public Shared Sub RegisterClass(ByVal key As String)
        Dim sb As StringBuilder = New StringBuilder(key)
        sb.Replace("HKEY_CLASSES_ROOT\", "")
        Dim subKey As Microsoft.Win32.RegistryKey
        subKey = Microsoft.Win32.Registry.ClassesRoot.OpenSubKey(sb.ToString(), True)
        ' The Control subkey marks the class as an ActiveX control to COM hosts. Only its
        ' existence matters, so the key is closed at once.
        subKey.CreateSubKey("Control").Close()

        Dim inprocServerKey As Microsoft.Win32.RegistryKey
        inprocServerKey = subKey.OpenSubKey("InprocServer32", True)
        ' CodeBase tells COM where the assembly file lives, so hosts can load it outside the
        ' global assembly cache.
        inprocServerKey.SetValue("CodeBase",
         System.Reflection.Assembly.GetExecutingAssembly().CodeBase)
        inprocServerKey.Close()
        subKey.Close()
    End Sub

    ''' <summary>
    ''' Reverses RegisterClass. Passing False to both deletes means a missing subkey or value is not
    ''' an error, so unregistering twice does not throw.
    ''' </summary>
    <ComUnregisterFunction()>
    Public Shared Sub UnregisterClass(ByVal key As String)
        Dim sb As StringBuilder = New StringBuilder(key)
        sb.Replace("HKEY_CLASSES_ROOT\", "")
        Dim subKey As Microsoft.Win32.RegistryKey
        subKey = Microsoft.Win32.Registry.ClassesRoot.OpenSubKey(sb.ToString(), True)
        subKey.DeleteSubKey("Control", False)

        Dim inprocServerKey As Microsoft.Win32.RegistryKey = subKey.OpenSubKey("InprocServer32", True)
        inprocServerKey.DeleteValue("CodeBase", False)
        inprocServerKey.Close()

        subKey.Close()
    End Sub
#Region "Properties"

    <Category("Quararex"),
    Description("Local database (quararexlocal.accdb) to bind with.")>
    Public Property LocalDatabase As String
        Get
            Return _localDatabase
        End Get
        Set
            _localDatabase = Value
            ' Refills the recent list from the new local database. Nothing is loaded if the path
            ' is empty or the file does not exist.
            FillLastBackendList()
        End Set
    End Property

    <Category("Quararex"),
    Description("Frontend database to bind with.")>
    Public Property FrontendDatabase As String
        Get
            Return _frontendDatabase
        End Get
        Set
            _frontendDatabase = Value
        End Set
    End Property

    <Category("Quararex"),
Description("Backend database to bind with.")>
    Public Property BackendDatabase As String
        Get
            Return _backendDatabase
        End Get
        Set
            _backendDatabase = Value
            ' Mirrors the value into the text box but leaves the recent list and radio buttons
            ' untouched.
            TextBoxSelection.Text = Value
        End Set
    End Property
    <Category("Quararex")>
    Public Property SelectionDescription As String
        Get
            Return _selectionDescription
        End Get
        Set
            _selectionDescription = Value
        End Set
    End Property
    <Category("Quararex"),
Description("Whether the control should perform the relink or simply get back the selected backend database.")>
    Public Property PerformRelink As Boolean
        Get
            Return _performRelink
        End Get
        Set
            _performRelink = Value
        End Set
    End Property


#End Region

#Region "Buttons"

    Private Sub ButtonSelect_Click(sender As Object, e As EventArgs) Handles ButtonSelect.Click
        OpenFileDialog1.CheckFileExists = True
        OpenFileDialog1.CheckPathExists = True
        OpenFileDialog1.DefaultExt = "accdb"
        OpenFileDialog1.Filter = "Access Files|*.accdb"
        OpenFileDialog1.Title = SelectionDescription
        ' Opens the dialog on the current backend's folder with its file preselected.
        If Not String.IsNullOrEmpty(_backendDatabase) Then
            Dim backendDirectory As String = IO.Path.GetDirectoryName(_backendDatabase)
            Dim backendFileName As String = IO.Path.GetFileName(_backendDatabase)
            OpenFileDialog1.InitialDirectory = backendDirectory
            OpenFileDialog1.FileName = backendFileName
        End If
        ' On Cancel the current selection stays as it was.
        If OpenFileDialog1.ShowDialog = DialogResult.Cancel Then
            OpenFileDialog1.Dispose()
            Exit Sub
        End If
        Dim selectedFile As String = OpenFileDialog1.FileName
        OpenFileDialog1.Dispose()
        If Not String.IsNullOrEmpty(selectedFile) Then
            TextBoxSelection.Text = selectedFile
            _backendDatabase = selectedFile
        End If
    End Sub

    Private Sub LinkBackendDatabase_Load(sender As Object, e As EventArgs) Handles MyBase.Load
    End Sub

    Private Sub ButtonLinkBackend_Click(sender As Object, e As EventArgs) Handles ButtonLinkBackend.Click
        Try
            Cursor = Cursors.WaitCursor
            RaiseEvent LinkStarted(Me, New LinkBackendDatabaseEventArgs("Link operation started."))
            Using dm As Data.Frontend.DataManager = New Data.Frontend.DataManager(_frontendDatabase)
                ' An outdated backend must be upgraded before linking, so the user is shown its
                ' version and asked to confirm.
                If dm.BackendUpdateIsAvailable(_backendDatabase) Then
                    If MessageBox.Show(TranslationHelper.Translate("Version der ausgewählten Datenbank: ") &
                    Data.DataUtility.GetBackendVersion(_backendDatabase) & vbNewLine &
                    TranslationHelper.Translate("Die Datenbank muss vor dem Einbinden aktualisiert werden. Möchten Sie fortfahren?"),
                                           Me.ProductName, MessageBoxButtons.YesNo, MessageBoxIcon.Question) = DialogResult.No Then
                        ' Leaving here still runs Finally, which restores the cursor.
                        Exit Sub
                    Else
                        Cursor = Cursors.WaitCursor
                        ' Upgrades are applied step by step. The version is reread before each
                        ' call and the loop repeats until no further update is reported.
                        While dm.BackendUpdateIsAvailable(_backendDatabase)
                            dm.UpdateVersion(Data.DataUtility.GetBackendVersion(_backendDatabase), _backendDatabase)
                        End While
                    End If
                End If
                ' With PerformRelink off, the backend is still upgraded and recorded, and the
                ' caller gets its path through LinkCompleted.
                If PerformRelink Then
                    dm.LinkBackend(_backendDatabase)
                    dm.UpdateReportData()
                End If
                ' Records the backend in the local database whether or not a relink was performed.
                Using local As Data.Local.LocalDb = New Data.Local.LocalDb(_localDatabase)
                    local.InsertLastBackend(_backendDatabase)
                End Using
            End Using
            RaiseEvent LinkCompleted(Me,
                                     New LinkBackendDatabaseEventArgs(
                                     "The selected backend database has been linked successfully!", _backendDatabase))
        Catch ex As Exception
            RaiseEvent LinkFailed(Me, New LinkBackendDatabaseEventArgs("Link operation failed." & vbNewLine & vbNewLine &
                                                                       "Details: " & ex.Message, ex))
        Finally
            Cursor = Cursors.Default
        End Try
    End Sub

    ''' <summary>
    ''' One handler serves both radio buttons. It enables only the matching panel and takes the
    ''' selection from that source, so switching modes replaces _backendDatabase.
    ''' </summary>
    Private Sub RadioButtonFromLastUsed_CheckedChanged(sender As Object, e As EventArgs) Handles _
       RadioButtonFromLastUsed.CheckedChanged, RadioButtonFromDisk.CheckedChanged
        Try
            PanelLastBackends.Enabled = RadioButtonFromLastUsed.Checked
            PanelSelection.Enabled = RadioButtonFromDisk.Checked
            If RadioButtonFromLastUsed.Checked Then
                _backendDatabase = CStr(ListBoxLastBackends.SelectedValue)
            Else
                ' Trimmed so stray spaces typed in the text box do not become part of the path.
                _backendDatabase = TextBoxSelection.Text.Trim
            End If
        Catch ex As Exception
            Throw
        End Try

    End Sub

    Private Sub ListBoxLastBackends_SelectedIndexChanged(sender As Object, e As EventArgs) _
        Handles ListBoxLastBackends.SelectedIndexChanged
        ' From disk, the text box's file stays the selection when the list is filled.
        If RadioButtonFromLastUsed.Checked Then _backendDatabase = CStr(ListBoxLastBackends.SelectedValue)
    End Sub

    ''' <summary>
    ''' Replaces the list's data source with the stored recent backends. It can be called again to
    ''' refresh after a link has added an entry.
    ''' </summary>
    Public Sub FillLastBackendList()
        If Not String.IsNullOrEmpty(_localDatabase) AndAlso My.Computer.FileSystem.FileExists(_localDatabase) Then
            Using local As Data.Local.LocalDb = New Data.Local.LocalDb(_localDatabase)
                Dim lastBackendList As List(Of String) = local.GetLastBackends()
                ListBoxLastBackends.DataSource = lastBackendList
            End Using
        End If
    End Sub

    Private Sub LinkBackendDatabase_Layout(sender As Object, e As LayoutEventArgs) Handles Me.Layout

    End Sub

    Private Sub LinkBackendDatabase_Paint(sender As Object, e As PaintEventArgs) Handles Me.Paint

    End Sub
#End Region

End Class
