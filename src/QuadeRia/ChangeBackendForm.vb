''' <summary>
''' Lets the user pick a backend database file through an embedded link control, which is seeded on
''' load with the stored frontend, backend and local database paths. On a successful link the chosen
''' backend path is saved to the settings, the control's message is shown,
''' CheckBackendGUIDAndLastPath runs, and the form closes with OK. On failure only the message is
''' shown and the form stays open.
''' </summary>
Public Class ChangeBackendForm

  Private Sub ChangeBackendForm_Load(sender As Object, e As EventArgs) Handles MyBase.Load
    LinkBackendDatabase1.SelectionDescription = "Select the backend database file to link"
    LinkBackendDatabase1.FrontendDatabase = My.Settings.FrontendDb
    LinkBackendDatabase1.BackendDatabase = My.Settings.BackendDb
    LinkBackendDatabase1.LocalDatabase = LocalDbFullPath
  End Sub

  Private Sub LinkBackendDatabase1_LinkCompleted(sender As Object, e As MinoLor.LinkBackendDatabaseEventArgs) Handles LinkBackendDatabase1.LinkCompleted
    Try
      ' The new path is saved before the backend check runs; if any step throws, the error is
      ' shown and the dialog stays open without an OK result.
      My.Settings.BackendDb = LinkBackendDatabase1.BackendDatabase
      My.Settings.Save()
      MessageBox.Show(e.Message, Me.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Information)
      CheckBackendGUIDAndLastPath()
      Me.DialogResult = Windows.Forms.DialogResult.OK
      Me.Close()
    Catch ex As Exception
      MessageBox.Show(ex.Message, Me.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Error)
    End Try
  End Sub

  Private Sub LinkBackendDatabase1_LinkFailed(sender As Object, e As MinoLor.LinkBackendDatabaseEventArgs) Handles LinkBackendDatabase1.LinkFailed
    Try
      MessageBox.Show(e.Message, Me.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Error)
    Catch ex As Exception
      MessageBox.Show(ex.Message, Me.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Error)
    End Try
  End Sub


  Private Sub LinkBackendDatabase1_Load(sender As Object, e As EventArgs) Handles LinkBackendDatabase1.Load

  End Sub
End Class
