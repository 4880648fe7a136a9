' Startup form that either opens the main form at once when the saved DevMode setting is on, or
' starts a timer whose first tick runs the asynchronous Start routine and then exits the
' application. Double-clicking Panel1 pauses that timer, asks for a password, derives a string
' from it with SHA-256 and Encryption.Encrypt, and compares that string with a stored one. A match
' saves DevMode and opens the main form, while a cancel or a mismatch restarts the timer.
Imports System.Security.Cryptography
Imports System.Text
Imports MinoLor

Public Class FormStart

    Private UpdatePermitted As Boolean

    Private Sub FormStart_FormClosing(sender As Object, e As FormClosingEventArgs) Handles MyBase.FormClosing

    End Sub

    Private Sub FormStart_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        If My.Settings.DevMode Then
            FormMain.ShowDialog()
            FormMain.Dispose()
            Me.Close()
        End If

        TimerStart.Start()
    End Sub

    Private Sub FormStart_Shown(sender As Object, e As EventArgs) Handles MyBase.Shown
        Application.DoEvents()
    End Sub

    Private Sub Panel1_DoubleClick(sender As Object, e As EventArgs) Handles Panel1.DoubleClick
        ' Stop the timer so the startup tick cannot fire while the password dialog is open; each
        ' path below restarts it except a matching password.
        TimerStart.Stop()
        Dim pwd As String = String.Empty
        Dim sec As String = "rÀÎÌ" & ChrW(11) & "d" & ChrW(173) & "g:)±ë¶O" & ChrW(5) & "˜§Ÿ" & ChrW(143) & ChrW(25) & "‘+ÿIO…ßÑ" & ChrW(3) & "$Ðb"
        Dim secR As String = String.Empty
        FormPassword.ShowDialog(Me)
        Try
            If FormPassword.DialogResult = Windows.Forms.DialogResult.OK Then
                pwd = FormPassword.TextBoxPwd.Text.Trim
            Else
                TimerStart.Start()
                Exit Sub
            End If
        Catch
            Throw
        Finally
            FormPassword.Dispose()
        End Try


        ' The SHA-256 hash of the password and a fixed salt are passed with the plain password to
        ' Encryption.Encrypt, and its bytes are turned back into a string with the default
        ' encoding so they can be compared with sec.
        Dim password As Byte() = SHA256.Create.ComputeHash(Encoding.Default.GetBytes(pwd))
        Dim salt As Byte() = Encoding.Default.GetBytes("ËçÑ2ÓÿJ‰ ŠFŸ‚fx" & ChrW(4))

        Using AES As SymmetricAlgorithm = New AesManaged
            secR = Encoding.Default.GetString(Encryption.Encrypt(AES, pwd, password, salt))
        End Using

        If String.Equals(secR, sec) Then
            My.Settings.DevMode = True
            My.Settings.Save()
            FormMain.ShowDialog()
            FormMain.Dispose()
            Me.Close()
        Else
            Windows.Forms.MessageBox.Show(MinoLor.TranslationHelper.Translate("Kennwort ungültig!"), Me.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Error)
            TimerStart.Start()
        End If
    End Sub

    Private Async Sub TimerStart_Tick(sender As Object, e As EventArgs) Handles TimerStart.Tick
        Try
            ' Stopping first means Start runs on only one tick; whether it finishes or throws,
            ' Finally exits the application.
            TimerStart.Stop()
            Await Start(True)
        Catch ex As Exception
            TraceHelper.WriteTraceException(ex, 0)
            MessageBox.Show(String.Format(TranslationHelper.Translate("{0} konnte aufgrund eines unerwarteten Fehler nicht gestartet werden.") & vbCrLf &
                                          TranslationHelper.Translate("Details: {1}"), Me.ProductName, ex.Message),
                            Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            Application.Exit()
            Me.Close()
        End Try
    End Sub
End Class
