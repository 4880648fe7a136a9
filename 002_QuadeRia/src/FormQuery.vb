Imports MinoLor.Data

''' <summary>
''' Runs the SELECT the user types against the current backend and shows the rows.
''' </summary>
Public Class FormQuery
    Inherits Form

    Friend WithEvents TextBoxQuery As New TextBox With {.Multiline = True, .ScrollBars = ScrollBars.Vertical, .Dock = DockStyle.Top, .Height = 80}
    Friend WithEvents ButtonExecute As New Button With {.Text = "Ausführen", .Dock = DockStyle.Top}
    Friend WithEvents GridResult As New DataGridView With {.Dock = DockStyle.Fill, .ReadOnly = True, .AllowUserToAddRows = False}

    Public Sub New()
        Text = "Datenbank abfragen"
        ClientSize = New Size(640, 420)
        StartPosition = FormStartPosition.CenterParent
        Controls.AddRange({GridResult, ButtonExecute, TextBoxQuery})
        AcceptButton = ButtonExecute
    End Sub

    Private Sub ButtonExecute_Click(sender As Object, e As EventArgs) Handles ButtonExecute.Click
        Try
            GridResult.DataSource = DataUtility.ExecuteSelect(My.Settings.BackendDb, TextBoxQuery.Text)
        Catch ex As Exception
            MessageBox.Show(ex.Message, ProductName, MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub
End Class
