<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class LinkBackendDatabase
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
        Me.OpenFileDialog1 = New System.Windows.Forms.OpenFileDialog()
        Me.TextBoxSelection = New System.Windows.Forms.TextBox()
        Me.ButtonSelect = New System.Windows.Forms.Button()
        Me.ButtonLinkBackend = New System.Windows.Forms.Button()
        Me.PanelSelection = New System.Windows.Forms.Panel()
        Me.PanelLastBackends = New System.Windows.Forms.Panel()
        Me.ListBoxLastBackends = New System.Windows.Forms.ListBox()
        Me.RadioButtonFromLastUsed = New System.Windows.Forms.RadioButton()
        Me.RadioButtonFromDisk = New System.Windows.Forms.RadioButton()
        Me.PanelSelection.SuspendLayout()
        Me.PanelLastBackends.SuspendLayout()
        Me.SuspendLayout()
        '
        'OpenFileDialog1
        '
        Me.OpenFileDialog1.FileName = "OpenFileDialog1"
        '
        'TextBoxSelection
        '
        Me.TextBoxSelection.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.TextBoxSelection.Font = New System.Drawing.Font("Tahoma", 8.25!)
        Me.TextBoxSelection.Location = New System.Drawing.Point(3, 8)
        Me.TextBoxSelection.Name = "TextBoxSelection"
        Me.TextBoxSelection.Size = New System.Drawing.Size(406, 21)
        Me.TextBoxSelection.TabIndex = 0
        '
        'ButtonSelect
        '
        Me.ButtonSelect.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.ButtonSelect.Font = New System.Drawing.Font("Tahoma", 8.25!)
        Me.ButtonSelect.Location = New System.Drawing.Point(415, 7)
        Me.ButtonSelect.Name = "ButtonSelect"
        Me.ButtonSelect.Size = New System.Drawing.Size(52, 23)
        Me.ButtonSelect.TabIndex = 2
        Me.ButtonSelect.Text = "..."
        Me.ButtonSelect.UseVisualStyleBackColor = True
        '
        'ButtonLinkBackend
        '
        Me.ButtonLinkBackend.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.ButtonLinkBackend.Font = New System.Drawing.Font("Tahoma", 8.25!)
        Me.ButtonLinkBackend.Location = New System.Drawing.Point(126, 231)
        Me.ButtonLinkBackend.Name = "ButtonLinkBackend"
        Me.ButtonLinkBackend.Size = New System.Drawing.Size(347, 23)
        Me.ButtonLinkBackend.TabIndex = 3
        Me.ButtonLinkBackend.Text = "Ausgewähltes Werkverzeichnis einbinden"
        Me.ButtonLinkBackend.UseVisualStyleBackColor = True
        '
        'PanelSelection
        '
        Me.PanelSelection.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.PanelSelection.Controls.Add(Me.TextBoxSelection)
        Me.PanelSelection.Controls.Add(Me.ButtonSelect)
        Me.PanelSelection.Location = New System.Drawing.Point(3, 174)
        Me.PanelSelection.Name = "PanelSelection"
        Me.PanelSelection.Size = New System.Drawing.Size(470, 37)
        Me.PanelSelection.TabIndex = 4
        '
        'PanelLastBackends
        '
        Me.PanelLastBackends.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.PanelLastBackends.Controls.Add(Me.ListBoxLastBackends)
        Me.PanelLastBackends.Location = New System.Drawing.Point(3, 27)
        Me.PanelLastBackends.Name = "PanelLastBackends"
        Me.PanelLastBackends.Size = New System.Drawing.Size(470, 107)
        Me.PanelLastBackends.TabIndex = 5
        '
        'ListBoxLastBackends
        '
        Me.ListBoxLastBackends.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.ListBoxLastBackends.FormattingEnabled = True
        Me.ListBoxLastBackends.Location = New System.Drawing.Point(0, 0)
        Me.ListBoxLastBackends.Name = "ListBoxLastBackends"
        Me.ListBoxLastBackends.Size = New System.Drawing.Size(470, 95)
        Me.ListBoxLastBackends.TabIndex = 0
        '
        'RadioButtonFromLastUsed
        '
        Me.RadioButtonFromLastUsed.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.RadioButtonFromLastUsed.AutoSize = True
        Me.RadioButtonFromLastUsed.Checked = True
        Me.RadioButtonFromLastUsed.Location = New System.Drawing.Point(3, 3)
        Me.RadioButtonFromLastUsed.Name = "RadioButtonFromLastUsed"
        Me.RadioButtonFromLastUsed.Size = New System.Drawing.Size(262, 17)
        Me.RadioButtonFromLastUsed.TabIndex = 6
        Me.RadioButtonFromLastUsed.TabStop = True
        Me.RadioButtonFromLastUsed.Text = "Wählen Sie ein Werkverzeichnis aus der Liste aus"
        Me.RadioButtonFromLastUsed.UseVisualStyleBackColor = False
        '
        'RadioButtonFromDisk
        '
        Me.RadioButtonFromDisk.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.RadioButtonFromDisk.AutoSize = True
        Me.RadioButtonFromDisk.Location = New System.Drawing.Point(3, 151)
        Me.RadioButtonFromDisk.Name = "RadioButtonFromDisk"
        Me.RadioButtonFromDisk.Size = New System.Drawing.Size(220, 17)
        Me.RadioButtonFromDisk.TabIndex = 7
        Me.RadioButtonFromDisk.Text = "Wählen Sie ein anderes Werkverzeichnis"
        Me.RadioButtonFromDisk.UseVisualStyleBackColor = True
        '
        'LinkBackendDatabase
        '
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None
        Me.Controls.Add(Me.RadioButtonFromDisk)
        Me.Controls.Add(Me.RadioButtonFromLastUsed)
        Me.Controls.Add(Me.PanelLastBackends)
        Me.Controls.Add(Me.PanelSelection)
        Me.Controls.Add(Me.ButtonLinkBackend)
        Me.MaximumSize = New System.Drawing.Size(476, 257)
        Me.MinimumSize = New System.Drawing.Size(476, 257)
        Me.Name = "LinkBackendDatabase"
        Me.Size = New System.Drawing.Size(476, 257)
        Me.PanelSelection.ResumeLayout(False)
        Me.PanelSelection.PerformLayout()
        Me.PanelLastBackends.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents OpenFileDialog1 As System.Windows.Forms.OpenFileDialog
    Friend WithEvents TextBoxSelection As System.Windows.Forms.TextBox
    Friend WithEvents ButtonSelect As System.Windows.Forms.Button
    Friend WithEvents ButtonLinkBackend As System.Windows.Forms.Button
    Friend WithEvents PanelSelection As System.Windows.Forms.Panel
    Friend WithEvents PanelLastBackends As System.Windows.Forms.Panel
    Friend WithEvents ListBoxLastBackends As System.Windows.Forms.ListBox
    Friend WithEvents RadioButtonFromLastUsed As System.Windows.Forms.RadioButton
    Friend WithEvents RadioButtonFromDisk As System.Windows.Forms.RadioButton
End Class
