Imports MinoLor.Data

''' <summary>
''' Runs the SELECT the user types against the current backend and shows the rows.
''' </summary>
Public Class FormQuery

    Private Sub ButtonExecute_Click(sender As Object, e As EventArgs) Handles ButtonExecute.Click
        Try
            GridResult.DataSource = DataUtility.ExecuteSelect(My.Settings.BackendDb, TextBoxQuery.Text)
        Catch ex As Exception
            MessageBox.Show(ex.Message, ProductName, MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub
End Class
