Imports MinoLor
Public Class FormLicence

  ''' <summary>
  ''' A single Licence instance is shared by the load handler and both properties.
  ''' </summary>
  Private _licence As New Licence

  ''' <summary>
  ''' Both properties check whatever key the embedded control holds when they are read, so they
  ''' reflect edits made in the form and not only the key loaded at start.
  ''' </summary>
  Public ReadOnly Property IsLicenceKeyValid As Boolean
    Get
      Return _licence.IsValidQuararexKey(FormLicenceKey1.LicenceKey)
    End Get
  End Property

  Public ReadOnly Property IsDemoKey As Boolean
    Get
      Return _licence.IsDemoMode(FormLicenceKey1.LicenceKey)
    End Get
  End Property

  Private Sub FormLicence_Load(sender As Object, e As EventArgs) Handles MyBase.Load
    Try
      Dim LicenceKey As String = _licence.GetQuararexKey(My.Settings.FrontendDb, LocalDbFullPath)
      FormLicenceKey1.FrontendDb = My.Settings.FrontendDb
      FormLicenceKey1.LocalDb = LocalDbFullPath
      FormLicenceKey1.SerialNumber = _licence.GetQuararexSerialNumber
      FormLicenceKey1.LicenceKey = LicenceKey
    Catch ex As Exception
      MessageBox.Show(ex.Message, Me.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Error)
      Me.Close()
    End Try
  End Sub
End Class
