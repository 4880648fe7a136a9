<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FTPDownload
    Inherits System.Windows.Forms.UserControl

    'UserControl overrides dispose to clean up the component list.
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

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.LabelFile = New System.Windows.Forms.Label()
        Me.LabelDownload = New System.Windows.Forms.Label()
        Me.ProgressBarDownload = New System.Windows.Forms.ProgressBar()
        Me.ButtonStartDownload = New System.Windows.Forms.Button()
        Me.ButtonCancel = New System.Windows.Forms.Button()
        Me.SuspendLayout()
        '
        'LabelFile
        '
        Me.LabelFile.AutoSize = True
        Me.LabelFile.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LabelFile.Location = New System.Drawing.Point(3, 49)
        Me.LabelFile.Name = "LabelFile"
        Me.LabelFile.Size = New System.Drawing.Size(38, 13)
        Me.LabelFile.TabIndex = 10
        Me.LabelFile.Text = "File ..."
        '
        'LabelDownload
        '
        Me.LabelDownload.AutoSize = True
        Me.LabelDownload.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LabelDownload.Location = New System.Drawing.Point(3, 11)
        Me.LabelDownload.Name = "LabelDownload"
        Me.LabelDownload.Size = New System.Drawing.Size(184, 13)
        Me.LabelDownload.TabIndex = 9
        Me.LabelDownload.Text = "Updates werden heruntergeladen ..."
        '
        'ProgressBarDownload
        '
        Me.ProgressBarDownload.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ProgressBarDownload.Location = New System.Drawing.Point(6, 27)
        Me.ProgressBarDownload.Name = "ProgressBarDownload"
        Me.ProgressBarDownload.Size = New System.Drawing.Size(376, 19)
        Me.ProgressBarDownload.TabIndex = 8
        '
        'ButtonStartDownload
        '
        Me.ButtonStartDownload.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ButtonStartDownload.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.ButtonStartDownload.Location = New System.Drawing.Point(307, 95)
        Me.ButtonStartDownload.Name = "ButtonStartDownload"
        Me.ButtonStartDownload.Size = New System.Drawing.Size(75, 23)
        Me.ButtonStartDownload.TabIndex = 12
        Me.ButtonStartDownload.Text = "Download"
        Me.ButtonStartDownload.UseVisualStyleBackColor = True
        '
        'ButtonCancel
        '
        Me.ButtonCancel.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ButtonCancel.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.ButtonCancel.Location = New System.Drawing.Point(226, 95)
        Me.ButtonCancel.Name = "ButtonCancel"
        Me.ButtonCancel.Size = New System.Drawing.Size(75, 23)
        Me.ButtonCancel.TabIndex = 13
        Me.ButtonCancel.Text = "Abbrechen"
        Me.ButtonCancel.UseVisualStyleBackColor = True
        '
        'FTPDownload
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.ButtonCancel)
        Me.Controls.Add(Me.ButtonStartDownload)
        Me.Controls.Add(Me.LabelFile)
        Me.Controls.Add(Me.LabelDownload)
        Me.Controls.Add(Me.ProgressBarDownload)
        Me.Name = "FTPDownload"
        Me.Size = New System.Drawing.Size(385, 121)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents LabelFile As System.Windows.Forms.Label
    Friend WithEvents LabelDownload As System.Windows.Forms.Label
    Friend WithEvents ProgressBarDownload As System.Windows.Forms.ProgressBar
    Friend WithEvents ButtonStartDownload As System.Windows.Forms.Button
    Friend WithEvents ButtonCancel As System.Windows.Forms.Button

End Class
