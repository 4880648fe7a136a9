''' <summary>
''' Asks for the developer password (FormStart, double-click on the splash).
''' </summary>
Public Class FormPassword
    Inherits Form

    Friend WithEvents TextBoxPwd As New TextBox With {.Location = New Point(12, 32), .Size = New Size(276, 20), .UseSystemPasswordChar = True}
    Friend WithEvents ButtonOK As New Button With {.Text = "OK", .Location = New Point(132, 64), .Size = New Size(75, 24), .DialogResult = DialogResult.OK}
    Friend WithEvents ButtonCancel As New Button With {.Text = "Abbrechen", .Location = New Point(213, 64), .Size = New Size(75, 24), .DialogResult = DialogResult.Cancel}

    Public Sub New()
        Text = "Kennwort"
        ClientSize = New Size(300, 100)
        FormBorderStyle = FormBorderStyle.FixedDialog
        StartPosition = FormStartPosition.CenterParent
        MaximizeBox = False
        MinimizeBox = False
        Controls.Add(New Label With {.Text = "Kennwort:", .Location = New Point(12, 12), .AutoSize = True})
        Controls.AddRange({TextBoxPwd, ButtonOK, ButtonCancel})
        AcceptButton = ButtonOK
        CancelButton = ButtonCancel
    End Sub
End Class
