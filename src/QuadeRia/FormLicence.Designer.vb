<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FormLicence
    Inherits System.Windows.Forms.Form

    'Das Formular überschreibt den Löschvorgang, um die Komponentenliste zu bereinigen.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Wird vom Windows Form-Designer benötigt.
    Private components As System.ComponentModel.IContainer

    'Hinweis: Die folgende Prozedur ist für den Windows Form-Designer erforderlich.
    'Das Bearbeiten ist mit dem Windows Form-Designer möglich.  
    'Das Bearbeiten mit dem Code-Editor ist nicht möglich.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.FormLicenceKey1 = New MinoLor.FormLicenceKey()
        Me.SuspendLayout()
        '
        'FormLicenceKey1
        '
        Me.FormLicenceKey1.Edition = "Edition"
        Me.FormLicenceKey1.ExpirationDate = New Date(2017, 1, 1, 0, 0, 0, 0)
        Me.FormLicenceKey1.FrontendDb = Nothing
        Me.FormLicenceKey1.LicenceKey = "0"
        Me.FormLicenceKey1.LocalDb = Nothing
        Me.FormLicenceKey1.Location = New System.Drawing.Point(12, 12)
        Me.FormLicenceKey1.MaximumSize = New System.Drawing.Size(546, 204)
        Me.FormLicenceKey1.MinimumSize = New System.Drawing.Size(546, 204)
        Me.FormLicenceKey1.ModuleText = "Module"
        Me.FormLicenceKey1.Name = "FormLicenceKey1"
        Me.FormLicenceKey1.SerialNumber = "Serien#"
        Me.FormLicenceKey1.Size = New System.Drawing.Size(546, 204)
        Me.FormLicenceKey1.TabIndex = 0
        '
        'FormLicence
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(879, 254)
        Me.Controls.Add(Me.FormLicenceKey1)
        Me.Name = "FormLicence"
        Me.Text = "Quararex Licence"
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents FormLicenceKey1 As MinoLor.FormLicenceKey
End Class
