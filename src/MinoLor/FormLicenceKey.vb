' A COM-visible Windows Forms control that shows and accepts a four-part licence key, and leaves
' decoding, validation and storage of the key to a single Licence instance. Assigning LicenceKey
' fills the four text boxes and then the edition, expiration and module labels from values that
' Licence decodes. ReadLicenceKey loads the stored key with FrontendDb and LocalDb, so those
' properties must be set before it is called. The OK button validates the typed key, stores it,
' refreshes the display and raises RestartRequired. Option Compare Text makes every string
' comparison here case-insensitive.
Option Compare Text

Imports System.Windows.Forms
Imports Quararex.Azure
Imports System.Text
Imports System.Reflection
Imports Microsoft.Win32
Imports System.ComponentModel
Imports System.Runtime.InteropServices

<ComClass("5C0F71E9-F5F1-4A3D-8907-23F957C2CF80")>
<ComVisible(True)>
<ProgId("MinoLor.FormLicenceKey")>
Public Class FormLicenceKey
    Private _frontendDb As String
    Private _localDb As String
    ''' <summary>
    ''' Every property setter and event handler below uses this one Licence object.
    ''' </summary>
    Private _licence As New Licence()

    <Category("Quararex")>
    Public Event RestartRequired()

    <Category("Quararex")>
    <Description("Frontend database to bind with.")>
    Public Property FrontendDb As String
        Get
            Return _frontendDb
        End Get
        Set(value As String)
            _frontendDb = value
        End Set
    End Property

    <Category("Quararex")>
    <Description("Local database to bind with.")>
    Public Property LocalDb As String
        Get
            Return _localDb
        End Get
        Set(value As String)
            _localDb = value
        End Set
    End Property

    <Category("Quararex")>
    Public Property SerialNumber As String
        Get
            Return lblSerialNumber.Text
        End Get
        Set(value As String)
            lblSerialNumber.Text = value
        End Set
    End Property

    <Category("Quararex")>
    Public Sub ReadLicenceKey()
        Try
            LicenceKey = _licence.GetQuararexKey(_frontendDb, _localDb)
        Catch ex As Exception
            ' On failure the message box is the only effect, and the key and labels shown keep
            ' their previous values.
            MessageBox.Show("Error in Licence.GetQuararexKey: " & ex.Message, "MinoLor", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    <Category("Quararex")>
    <Description("Licence Key to use")>
    Public Property LicenceKey As String
        Get
            ' Only the first box decides "no key": if it is empty the result is "0", whatever the
            ' other three boxes hold. This matches the setter's treatment of "0".
            If String.IsNullOrEmpty(txtLicence1.Text.Trim) Then Return "0"
            ' The parts are joined with hyphens, e.g. "AB12-CD34-EF56-GH78". Empty later boxes
            ' still produce hyphens, as in "AB12---".
            Return txtLicence1.Text.Trim & "-" & txtLicence2.Text.Trim & "-" & txtLicence3.Text.Trim & "-" & txtLicence4.Text.Trim
        End Get
        Set(value As String)
            ' A null or empty value changes nothing, so the boxes and labels stay as they were.
            If Not String.IsNullOrEmpty(value) Then
                'value example = XXXX-XXXX-XXXX-XXXX
                Dim arrKey As String()
                If Not value = "0" Then
                    ' The value must split into at least four parts, or the indexing below throws.
                    ' Any parts after the fourth are ignored.
                    arrKey = Split(value, "-")
                    txtLicence1.Text = arrKey(0)
                    txtLicence2.Text = arrKey(1)
                    txtLicence3.Text = arrKey(2)
                    txtLicence4.Text = arrKey(3)
                Else
                    'key = 0
                    txtLicence1.Text = ""
                    txtLicence2.Text = ""
                    txtLicence3.Text = ""
                    txtLicence4.Text = ""
                End If
                ' The labels are still decoded from the value when it is "0", so a missing key
                ' also gets edition and date text.
                Edition = _licence.GetQuararexEditionText(value)
                ' A valid permanent key shows the date until which updates are covered. Every
                ' other key, including an invalid one, shows its plain expiration date.
                If _licence.IsValidQuararexKey(value, "") AndAlso _licence.IsPermanentLicence(value) Then
                    lblExpirationDescr.Text = TranslationHelper.Translate("Dauerlizenz - Updates bis")
                    ExpirationDate = _licence.GetUpdateExpirationDateFromKey(value)
                Else
                    lblExpirationDescr.Text = TranslationHelper.Translate("Ablaufdatum")
                    ExpirationDate = _licence.GetExpirationDateFromQuararexKey(value)
                End If
                ModuleText = _licence.GetValidModulesText(value)
            End If
        End Set
    End Property

    <Category("Quararex")>
    <Description("Expiration date of the licence key.")>
    Public Property ExpirationDate As Date
        Get
            ' CDate parses the label text in the current culture, so it throws while the label is
            ' still empty or holds text that is not a date.
            Return CDate(lblExpiration.Text)
        End Get
        Set(value As Date)
            lblExpiration.Text = value.ToShortDateString
            ' Only dates strictly before today turn red, so a key that expires today is shown in
            ' black.
            If value < Today Then
                lblExpiration.ForeColor = Color.Red
            Else
                lblExpiration.ForeColor = Color.Black
            End If
        End Set
    End Property

    <Category("Quararex")>
    Public Property ModuleText As String
        Get
            Return lblModule.Text
        End Get
        Set(value As String)
            lblModule.Text = value
        End Set
    End Property

    <Category("Quararex")>
    Public Property Edition As String
        Get
            Return lblEdition.Text
        End Get
        Set(value As String)
            lblEdition.Text = value
            ' The edition is red when it equals the edition text for key "0", which is the
            ' no-licence case. Because of Option Compare Text, a match that differs only in letter
            ' case also turns red.
            If value = _licence.GetQuararexEditionText(CStr(0)) Then
                lblEdition.ForeColor = Color.Red
            Else
                lblEdition.ForeColor = Color.Black
            End If
        End Set
    End Property

#Region "Form property methods (Register ans UnRegister COM class)"
    <System.Runtime.InteropServices.ComRegisterFunction()>
    Public Shared Sub RegisterClass(ByVal key As String)
        ' Strip off HKEY_CLASSES_ROOT\ from the passed key as I don't need it
        Dim sb As StringBuilder = New StringBuilder(key)
        ' The key arrives as a full path starting with HKEY_CLASSES_ROOT\, but OpenSubKey here is
        ' relative to ClassesRoot, so the prefix must be removed.
        sb.Replace("HKEY_CLASSES_ROOT\", "")
        ' Open the CLSID\{guid} key for write access
        Dim k As RegistryKey = Registry.ClassesRoot.OpenSubKey(sb.ToString(), True)

        ' And create the 'Control' key - this allows it to show up in
        ' the ActiveX control container
        Dim ctrl As RegistryKey = k.CreateSubKey("Control")
        ctrl.Close()

        ' Next create the CodeBase entry - needed if not string named and GACced.
        Dim inprocServer32 As RegistryKey = k.OpenSubKey("InprocServer32", True)
        inprocServer32.SetValue("CodeBase", Assembly.GetExecutingAssembly().CodeBase)
        inprocServer32.Close()

        ' Finally close the main key
        k.Close()
    End Sub

    <System.Runtime.InteropServices.ComUnregisterFunction()> _
    Public Shared Sub UnregisterClass(ByVal key As String)
        Dim sb As StringBuilder = New StringBuilder(key)
        ' The same prefix is removed for the same reason as in RegisterClass.
        sb.Replace("HKEY_CLASSES_ROOT\", "")
        ' Open HKCR\CLSID\{guid} for write access
        Dim k As RegistryKey = Registry.ClassesRoot.OpenSubKey(sb.ToString(), True)

        ' Delete the 'Control' key, but don't throw an exception if it does not exist
        k.DeleteSubKey("Control", False)

        ' Open CodeBase as writable
        Dim inprocServerKey As RegistryKey = k.OpenSubKey("InprocServer32", True)
        ' Delete the CodeBase value, but don't throw an exception if it does not exist
        inprocServerKey.DeleteValue("CodeBase", False)
        inprocServerKey.Close()

        ' Close the main key
        k.Close()
    End Sub

#End Region

    ' allow entries of letters and numbers 
    Private Sub txtLicence_KeyPress(ByVal sender As Object, ByVal e As KeyPressEventArgs) Handles txtLicence2.KeyPress, txtLicence1.KeyPress
        ' Control characters such as Backspace always get through. This filter only applies to the
        ' first two boxes, so the third and fourth accept any character.
        If Not Char.IsControl(e.KeyChar) AndAlso (Not Char.IsLetter(e.KeyChar) And Not Char.IsNumber(e.KeyChar)) Then
            e.Handled = True
        End If
    End Sub

    'Automatic focus switching
    Private Sub txtLicence1_TextChanged(sender As Object, e As EventArgs) Handles txtLicence1.TextChanged
        ' Setting upper casing on each change makes typed letters appear in upper case.
        txtLicence1.CharacterCasing = CharacterCasing.Upper
        ' When the first box reaches the part-one length from Licence, focus jumps to the second
        ' box.
        If txtLicence1.TextLength = _licence.INTLENGTHLICENCEKEY_PART1 Then txtLicence2.Focus()
    End Sub

    'Automatic focus switching
    Private Sub txtLicence2_TextChanged(sender As Object, e As EventArgs) Handles txtLicence2.TextChanged
        txtLicence2.CharacterCasing = CharacterCasing.Upper
        ' Focus moves on only when the second box equals the serial number in hex with each B
        ' turned into W. For example, serial 2987 gives hex "BAB" and the expected text "WAW".
        If txtLicence2.Text = Replace(Hex(_licence.GetQuararexSerialNumber), "B", "W") Then txtLicence3.Focus()
    End Sub

    Private Sub txtLicence3_TextChanged(sender As Object, e As EventArgs) Handles txtLicence3.TextChanged
        txtLicence3.CharacterCasing = CharacterCasing.Upper
    End Sub

    Private Sub txtLicence4_TextChanged(sender As Object, e As EventArgs) Handles txtLicence4.TextChanged
        txtLicence4.CharacterCasing = CharacterCasing.Upper
    End Sub

    Private Sub btnOK_Click(sender As Object, e As EventArgs) Handles btnOK.Click
        ' The key is built directly from the boxes, without the getter's "0" rule, so four empty
        ' boxes give "---" and it is rejected by validation.
        Dim enteredKey As String = txtLicence1.Text.Trim() & "-" & txtLicence2.Text.Trim() & "-" & txtLicence3.Text.Trim() & "-" & txtLicence4.Text.Trim()
        Try
            If String.IsNullOrEmpty(FrontendDb) Then
                MessageBox.Show("The FormLicenceKey.FrontendDb property cannot be empty.", ProductName, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                Return
            End If

            ' Only FrontendDb is checked for existence; LocalDb is passed on unchecked.
            If Not My.Computer.FileSystem.FileExists(FrontendDb) Then
                MessageBox.Show("The database file " & FrontendDb & " doesn't exist. Set a valid value for the FormLicenceKey.FrontendDb property.", ProductName, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                Return
            End If

            Dim errorMessage As String = ""
            ' The key is stored before the labels are refreshed. RestartRequired is raised only
            ' after SetQuararexKey returned without throwing.
            If _licence.IsValidQuararexKey(enteredKey, errorMessage) Then
                _licence.SetQuararexKey(enteredKey, FrontendDb, LocalDb)
                ' If this display refresh throws after the key was stored, the catch block shows
                ' the error, the key stays saved and RestartRequired is not raised.
                LicenceKey = enteredKey
                MessageBox.Show(TranslationHelper.Translate("Der Schlüssel wurde erfolgreich aktiviert."), ProductName, MessageBoxButtons.OK, MessageBoxIcon.Information)
                RaiseEvent RestartRequired()
            Else
                MessageBox.Show(errorMessage, ProductName, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            End If
        Catch ex As Exception
            MessageBox.Show(ex.Message, ProductName, MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    Private Sub FormLicenceKey_Load(sender As Object, e As EventArgs) Handles MyBase.Load

    End Sub
End Class
