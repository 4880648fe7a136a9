<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ChangeBackendForm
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(ChangeBackendForm))
        Me.LinkBackendDatabase1 = New MinoLor.LinkBackendDatabase()
        Me.SuspendLayout()
        '
        'LinkBackendDatabase1
        '
        Me.LinkBackendDatabase1.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.LinkBackendDatabase1.BackendDatabase = Nothing
        Me.LinkBackendDatabase1.FrontendDatabase = Nothing
        Me.LinkBackendDatabase1.LocalDatabase = Nothing
        Me.LinkBackendDatabase1.Location = New System.Drawing.Point(12, 12)
        Me.LinkBackendDatabase1.MaximumSize = New System.Drawing.Size(476, 257)
        Me.LinkBackendDatabase1.MinimumSize = New System.Drawing.Size(476, 257)
        Me.LinkBackendDatabase1.Name = "LinkBackendDatabase1"
        Me.LinkBackendDatabase1.PerformRelink = True
        Me.LinkBackendDatabase1.SelectionDescription = "Selection description"
        Me.LinkBackendDatabase1.Size = New System.Drawing.Size(476, 257)
        Me.LinkBackendDatabase1.TabIndex = 0
        '
        'ChangeBackendForm
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(504, 289)
        Me.Controls.Add(Me.LinkBackendDatabase1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "ChangeBackendForm"
        Me.SizeGripStyle = System.Windows.Forms.SizeGripStyle.Hide
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Change backend database"
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents LinkBackendDatabase1 As MinoLor.LinkBackendDatabase
End Class
