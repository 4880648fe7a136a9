<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FormQuery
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
        Me.TextBoxQuery = New System.Windows.Forms.TextBox()
        Me.ButtonExecute = New System.Windows.Forms.Button()
        Me.GridResult = New System.Windows.Forms.DataGridView()
        CType(Me.GridResult, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'TextBoxQuery
        '
        Me.TextBoxQuery.Dock = System.Windows.Forms.DockStyle.Top
        Me.TextBoxQuery.Location = New System.Drawing.Point(0, 0)
        Me.TextBoxQuery.Multiline = True
        Me.TextBoxQuery.Name = "TextBoxQuery"
        Me.TextBoxQuery.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.TextBoxQuery.Size = New System.Drawing.Size(640, 80)
        Me.TextBoxQuery.TabIndex = 0
        '
        'ButtonExecute
        '
        Me.ButtonExecute.Dock = System.Windows.Forms.DockStyle.Top
        Me.ButtonExecute.Location = New System.Drawing.Point(0, 80)
        Me.ButtonExecute.Name = "ButtonExecute"
        Me.ButtonExecute.Size = New System.Drawing.Size(640, 23)
        Me.ButtonExecute.TabIndex = 1
        Me.ButtonExecute.Text = "Ausführen"
        Me.ButtonExecute.UseVisualStyleBackColor = True
        '
        'GridResult
        '
        Me.GridResult.AllowUserToAddRows = False
        Me.GridResult.Dock = System.Windows.Forms.DockStyle.Fill
        Me.GridResult.Location = New System.Drawing.Point(0, 103)
        Me.GridResult.Name = "GridResult"
        Me.GridResult.ReadOnly = True
        Me.GridResult.Size = New System.Drawing.Size(640, 317)
        Me.GridResult.TabIndex = 2
        '
        'FormQuery
        '
        Me.AcceptButton = Me.ButtonExecute
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(640, 420)
        Me.Controls.Add(Me.GridResult)
        Me.Controls.Add(Me.ButtonExecute)
        Me.Controls.Add(Me.TextBoxQuery)
        Me.Name = "FormQuery"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Datenbank abfragen"
        CType(Me.GridResult, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents TextBoxQuery As System.Windows.Forms.TextBox
    Friend WithEvents ButtonExecute As System.Windows.Forms.Button
    Friend WithEvents GridResult As System.Windows.Forms.DataGridView
End Class
