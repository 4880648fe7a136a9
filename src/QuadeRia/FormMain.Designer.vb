<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FormMain
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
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
        Dim Label1 As System.Windows.Forms.Label
        Dim Label3 As System.Windows.Forms.Label
        Dim Label2 As System.Windows.Forms.Label
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FormMain))
        Me.ButtonDriveInfo = New System.Windows.Forms.Button()
        Me.ButtonStartQuararex = New System.Windows.Forms.Button()
        Me.TextBoxFrontendDatabase = New System.Windows.Forms.TextBox()
        Me.ButtonSaveFrontendDatabase = New System.Windows.Forms.Button()
        Me.TextBoxOptionName = New System.Windows.Forms.TextBox()
        Me.ButtonReadOptionValue = New System.Windows.Forms.Button()
        Me.txtQuararexSerialNumber = New System.Windows.Forms.TextBox()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.txtLicenceKey = New System.Windows.Forms.TextBox()
        Me.ButtonTestUpdateVersion = New System.Windows.Forms.Button()
        Me.ButtonFormLicenceKey = New System.Windows.Forms.Button()
        Me.PictureBox1 = New System.Windows.Forms.PictureBox()
        Me.MenuStrip1 = New System.Windows.Forms.MenuStrip()
        Me.UtilityToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.BackendManagementToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.btnNewEmptyBackend = New System.Windows.Forms.ToolStripMenuItem()
        Me.btnDuplicateCurrentBackend = New System.Windows.Forms.ToolStripMenuItem()
        Me.btnChangeBackend = New System.Windows.Forms.ToolStripMenuItem()
        Me.btnUpdateBackend = New System.Windows.Forms.ToolStripMenuItem()
        Me.LicenceKeyToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.QueryDatabaseToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.DisableDevModeToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.AboutToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.SyncToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.StatusStrip1 = New System.Windows.Forms.StatusStrip()
        Me.StatusLabelBackend = New System.Windows.Forms.ToolStripStatusLabel()
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.RadioButtonAccess2003 = New System.Windows.Forms.RadioButton()
        Me.RadioButtonAccess2007 = New System.Windows.Forms.RadioButton()
        Me.RadioButtonAccess2010 = New System.Windows.Forms.RadioButton()
        Me.RadioButtonAccess2013 = New System.Windows.Forms.RadioButton()
        Me.RadioButtonAccess2016 = New System.Windows.Forms.RadioButton()
        Me.Button1 = New System.Windows.Forms.Button()
        Me.GroupBoxLicence = New System.Windows.Forms.GroupBox()
        Me.txtLicenceGUID = New System.Windows.Forms.TextBox()
        Me.GroupBoxOptions = New System.Windows.Forms.GroupBox()
        Label1 = New System.Windows.Forms.Label()
        Label3 = New System.Windows.Forms.Label()
        Label2 = New System.Windows.Forms.Label()
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.MenuStrip1.SuspendLayout()
        Me.StatusStrip1.SuspendLayout()
        Me.GroupBox1.SuspendLayout()
        Me.GroupBoxLicence.SuspendLayout()
        Me.GroupBoxOptions.SuspendLayout()
        Me.SuspendLayout()
        '
        'Label1
        '
        resources.ApplyResources(Label1, "Label1")
        Label1.Name = "Label1"
        '
        'Label3
        '
        resources.ApplyResources(Label3, "Label3")
        Label3.Name = "Label3"
        '
        'Label2
        '
        resources.ApplyResources(Label2, "Label2")
        Label2.Name = "Label2"
        '
        'ButtonDriveInfo
        '
        resources.ApplyResources(Me.ButtonDriveInfo, "ButtonDriveInfo")
        Me.ButtonDriveInfo.Name = "ButtonDriveInfo"
        Me.ButtonDriveInfo.UseVisualStyleBackColor = True
        '
        'ButtonStartQuararex
        '
        resources.ApplyResources(Me.ButtonStartQuararex, "ButtonStartQuararex")
        Me.ButtonStartQuararex.Name = "ButtonStartQuararex"
        Me.ButtonStartQuararex.UseVisualStyleBackColor = True
        '
        'TextBoxFrontendDatabase
        '
        resources.ApplyResources(Me.TextBoxFrontendDatabase, "TextBoxFrontendDatabase")
        Me.TextBoxFrontendDatabase.Name = "TextBoxFrontendDatabase"
        '
        'ButtonSaveFrontendDatabase
        '
        resources.ApplyResources(Me.ButtonSaveFrontendDatabase, "ButtonSaveFrontendDatabase")
        Me.ButtonSaveFrontendDatabase.Name = "ButtonSaveFrontendDatabase"
        Me.ButtonSaveFrontendDatabase.UseVisualStyleBackColor = True
        '
        'TextBoxOptionName
        '
        resources.ApplyResources(Me.TextBoxOptionName, "TextBoxOptionName")
        Me.TextBoxOptionName.Name = "TextBoxOptionName"
        '
        'ButtonReadOptionValue
        '
        resources.ApplyResources(Me.ButtonReadOptionValue, "ButtonReadOptionValue")
        Me.ButtonReadOptionValue.Name = "ButtonReadOptionValue"
        Me.ButtonReadOptionValue.UseVisualStyleBackColor = True
        '
        'txtQuararexSerialNumber
        '
        resources.ApplyResources(Me.txtQuararexSerialNumber, "txtQuararexSerialNumber")
        Me.txtQuararexSerialNumber.Name = "txtQuararexSerialNumber"
        '
        'Label4
        '
        resources.ApplyResources(Me.Label4, "Label4")
        Me.Label4.Name = "Label4"
        '
        'Label5
        '
        resources.ApplyResources(Me.Label5, "Label5")
        Me.Label5.Name = "Label5"
        '
        'txtLicenceKey
        '
        resources.ApplyResources(Me.txtLicenceKey, "txtLicenceKey")
        Me.txtLicenceKey.Name = "txtLicenceKey"
        '
        'ButtonTestUpdateVersion
        '
        resources.ApplyResources(Me.ButtonTestUpdateVersion, "ButtonTestUpdateVersion")
        Me.ButtonTestUpdateVersion.Name = "ButtonTestUpdateVersion"
        Me.ButtonTestUpdateVersion.UseVisualStyleBackColor = True
        '
        'ButtonFormLicenceKey
        '
        resources.ApplyResources(Me.ButtonFormLicenceKey, "ButtonFormLicenceKey")
        Me.ButtonFormLicenceKey.Name = "ButtonFormLicenceKey"
        Me.ButtonFormLicenceKey.UseVisualStyleBackColor = True
        '
        'PictureBox1
        '
        Me.PictureBox1.Image = My.Resources.Resources.quararexwv1
        resources.ApplyResources(Me.PictureBox1, "PictureBox1")
        Me.PictureBox1.Name = "PictureBox1"
        Me.PictureBox1.TabStop = False
        '
        'MenuStrip1
        '
        resources.ApplyResources(Me.MenuStrip1, "MenuStrip1")
        Me.MenuStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.UtilityToolStripMenuItem, Me.SyncToolStripMenuItem})
        Me.MenuStrip1.Name = "MenuStrip1"
        '
        'UtilityToolStripMenuItem
        '
        Me.UtilityToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.BackendManagementToolStripMenuItem, Me.LicenceKeyToolStripMenuItem, Me.QueryDatabaseToolStripMenuItem, Me.DisableDevModeToolStripMenuItem, Me.AboutToolStripMenuItem})
        Me.UtilityToolStripMenuItem.Name = "UtilityToolStripMenuItem"
        resources.ApplyResources(Me.UtilityToolStripMenuItem, "UtilityToolStripMenuItem")
        '
        'BackendManagementToolStripMenuItem
        '
        Me.BackendManagementToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.btnNewEmptyBackend, Me.btnDuplicateCurrentBackend, Me.btnChangeBackend, Me.btnUpdateBackend})
        Me.BackendManagementToolStripMenuItem.Name = "BackendManagementToolStripMenuItem"
        resources.ApplyResources(Me.BackendManagementToolStripMenuItem, "BackendManagementToolStripMenuItem")
        '
        'btnNewEmptyBackend
        '
        Me.btnNewEmptyBackend.Name = "btnNewEmptyBackend"
        resources.ApplyResources(Me.btnNewEmptyBackend, "btnNewEmptyBackend")
        '
        'btnDuplicateCurrentBackend
        '
        Me.btnDuplicateCurrentBackend.Name = "btnDuplicateCurrentBackend"
        resources.ApplyResources(Me.btnDuplicateCurrentBackend, "btnDuplicateCurrentBackend")
        '
        'btnChangeBackend
        '
        Me.btnChangeBackend.Name = "btnChangeBackend"
        resources.ApplyResources(Me.btnChangeBackend, "btnChangeBackend")
        '
        'btnUpdateBackend
        '
        Me.btnUpdateBackend.Name = "btnUpdateBackend"
        resources.ApplyResources(Me.btnUpdateBackend, "btnUpdateBackend")
        '
        'LicenceKeyToolStripMenuItem
        '
        Me.LicenceKeyToolStripMenuItem.Name = "LicenceKeyToolStripMenuItem"
        resources.ApplyResources(Me.LicenceKeyToolStripMenuItem, "LicenceKeyToolStripMenuItem")
        '
        'QueryDatabaseToolStripMenuItem
        '
        Me.QueryDatabaseToolStripMenuItem.Name = "QueryDatabaseToolStripMenuItem"
        resources.ApplyResources(Me.QueryDatabaseToolStripMenuItem, "QueryDatabaseToolStripMenuItem")
        '
        'DisableDevModeToolStripMenuItem
        '
        Me.DisableDevModeToolStripMenuItem.Name = "DisableDevModeToolStripMenuItem"
        resources.ApplyResources(Me.DisableDevModeToolStripMenuItem, "DisableDevModeToolStripMenuItem")
        '
        'AboutToolStripMenuItem
        '
        Me.AboutToolStripMenuItem.Name = "AboutToolStripMenuItem"
        resources.ApplyResources(Me.AboutToolStripMenuItem, "AboutToolStripMenuItem")
        '
        'SyncToolStripMenuItem
        '
        Me.SyncToolStripMenuItem.Name = "SyncToolStripMenuItem"
        resources.ApplyResources(Me.SyncToolStripMenuItem, "SyncToolStripMenuItem")
        '
        'StatusStrip1
        '
        Me.StatusStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.StatusLabelBackend})
        resources.ApplyResources(Me.StatusStrip1, "StatusStrip1")
        Me.StatusStrip1.Name = "StatusStrip1"
        '
        'StatusLabelBackend
        '
        Me.StatusLabelBackend.Name = "StatusLabelBackend"
        resources.ApplyResources(Me.StatusLabelBackend, "StatusLabelBackend")
        '
        'GroupBox1
        '
        resources.ApplyResources(Me.GroupBox1, "GroupBox1")
        Me.GroupBox1.Controls.Add(Me.RadioButtonAccess2003)
        Me.GroupBox1.Controls.Add(Me.RadioButtonAccess2007)
        Me.GroupBox1.Controls.Add(Me.RadioButtonAccess2010)
        Me.GroupBox1.Controls.Add(Me.RadioButtonAccess2013)
        Me.GroupBox1.Controls.Add(Me.RadioButtonAccess2016)
        Me.GroupBox1.Controls.Add(Me.ButtonStartQuararex)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.TabStop = False
        '
        'RadioButtonAccess2003
        '
        resources.ApplyResources(Me.RadioButtonAccess2003, "RadioButtonAccess2003")
        Me.RadioButtonAccess2003.Name = "RadioButtonAccess2003"
        Me.RadioButtonAccess2003.UseVisualStyleBackColor = True
        '
        'RadioButtonAccess2007
        '
        resources.ApplyResources(Me.RadioButtonAccess2007, "RadioButtonAccess2007")
        Me.RadioButtonAccess2007.Name = "RadioButtonAccess2007"
        Me.RadioButtonAccess2007.UseVisualStyleBackColor = True
        '
        'RadioButtonAccess2010
        '
        resources.ApplyResources(Me.RadioButtonAccess2010, "RadioButtonAccess2010")
        Me.RadioButtonAccess2010.Name = "RadioButtonAccess2010"
        Me.RadioButtonAccess2010.UseVisualStyleBackColor = True
        '
        'RadioButtonAccess2013
        '
        resources.ApplyResources(Me.RadioButtonAccess2013, "RadioButtonAccess2013")
        Me.RadioButtonAccess2013.Name = "RadioButtonAccess2013"
        Me.RadioButtonAccess2013.UseVisualStyleBackColor = True
        '
        'RadioButtonAccess2016
        '
        resources.ApplyResources(Me.RadioButtonAccess2016, "RadioButtonAccess2016")
        Me.RadioButtonAccess2016.Checked = True
        Me.RadioButtonAccess2016.Name = "RadioButtonAccess2016"
        Me.RadioButtonAccess2016.TabStop = True
        Me.RadioButtonAccess2016.UseVisualStyleBackColor = True
        '
        'Button1
        '
        resources.ApplyResources(Me.Button1, "Button1")
        Me.Button1.Name = "Button1"
        Me.Button1.UseVisualStyleBackColor = True
        '
        'GroupBoxLicence
        '
        Me.GroupBoxLicence.Controls.Add(Me.txtLicenceGUID)
        Me.GroupBoxLicence.Controls.Add(Label2)
        Me.GroupBoxLicence.Controls.Add(Me.Label4)
        Me.GroupBoxLicence.Controls.Add(Me.txtQuararexSerialNumber)
        Me.GroupBoxLicence.Controls.Add(Me.txtLicenceKey)
        Me.GroupBoxLicence.Controls.Add(Me.Label5)
        Me.GroupBoxLicence.Controls.Add(Me.ButtonFormLicenceKey)
        resources.ApplyResources(Me.GroupBoxLicence, "GroupBoxLicence")
        Me.GroupBoxLicence.Name = "GroupBoxLicence"
        Me.GroupBoxLicence.TabStop = False
        '
        'txtLicenceGUID
        '
        resources.ApplyResources(Me.txtLicenceGUID, "txtLicenceGUID")
        Me.txtLicenceGUID.Name = "txtLicenceGUID"
        Me.txtLicenceGUID.ReadOnly = True
        '
        'GroupBoxOptions
        '
        resources.ApplyResources(Me.GroupBoxOptions, "GroupBoxOptions")
        Me.GroupBoxOptions.Controls.Add(Label3)
        Me.GroupBoxOptions.Controls.Add(Me.TextBoxOptionName)
        Me.GroupBoxOptions.Controls.Add(Me.Button1)
        Me.GroupBoxOptions.Controls.Add(Me.ButtonReadOptionValue)
        Me.GroupBoxOptions.Controls.Add(Me.ButtonDriveInfo)
        Me.GroupBoxOptions.Controls.Add(Me.ButtonSaveFrontendDatabase)
        Me.GroupBoxOptions.Controls.Add(Me.ButtonTestUpdateVersion)
        Me.GroupBoxOptions.Controls.Add(Label1)
        Me.GroupBoxOptions.Controls.Add(Me.TextBoxFrontendDatabase)
        Me.GroupBoxOptions.Name = "GroupBoxOptions"
        Me.GroupBoxOptions.TabStop = False
        '
        'FormMain
        '
        resources.ApplyResources(Me, "$this")
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.GroupBoxOptions)
        Me.Controls.Add(Me.GroupBoxLicence)
        Me.Controls.Add(Me.GroupBox1)
        Me.Controls.Add(Me.StatusStrip1)
        Me.Controls.Add(Me.PictureBox1)
        Me.Controls.Add(Me.MenuStrip1)
        Me.MainMenuStrip = Me.MenuStrip1
        Me.Name = "FormMain"
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.MenuStrip1.ResumeLayout(False)
        Me.MenuStrip1.PerformLayout()
        Me.StatusStrip1.ResumeLayout(False)
        Me.StatusStrip1.PerformLayout()
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox1.PerformLayout()
        Me.GroupBoxLicence.ResumeLayout(False)
        Me.GroupBoxLicence.PerformLayout()
        Me.GroupBoxOptions.ResumeLayout(False)
        Me.GroupBoxOptions.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents ButtonDriveInfo As System.Windows.Forms.Button
    Friend WithEvents ButtonStartQuararex As System.Windows.Forms.Button
    Friend WithEvents TextBoxFrontendDatabase As System.Windows.Forms.TextBox
    Friend WithEvents ButtonSaveFrontendDatabase As System.Windows.Forms.Button
    Friend WithEvents TextBoxOptionName As System.Windows.Forms.TextBox
    Friend WithEvents ButtonReadOptionValue As System.Windows.Forms.Button
    Friend WithEvents txtQuararexSerialNumber As System.Windows.Forms.TextBox
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents txtLicenceKey As System.Windows.Forms.TextBox
    Friend WithEvents ButtonTestUpdateVersion As System.Windows.Forms.Button
    Friend WithEvents ButtonFormLicenceKey As System.Windows.Forms.Button
    Friend WithEvents PictureBox1 As System.Windows.Forms.PictureBox
    Friend WithEvents MenuStrip1 As System.Windows.Forms.MenuStrip
    Friend WithEvents UtilityToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents StatusStrip1 As System.Windows.Forms.StatusStrip
    Friend WithEvents StatusLabelBackend As System.Windows.Forms.ToolStripStatusLabel
    Friend WithEvents LicenceKeyToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents RadioButtonAccess2003 As System.Windows.Forms.RadioButton
    Friend WithEvents RadioButtonAccess2007 As System.Windows.Forms.RadioButton
    Friend WithEvents RadioButtonAccess2010 As System.Windows.Forms.RadioButton
    Friend WithEvents RadioButtonAccess2013 As System.Windows.Forms.RadioButton
    Friend WithEvents RadioButtonAccess2016 As System.Windows.Forms.RadioButton
    Friend WithEvents Button1 As System.Windows.Forms.Button
    Friend WithEvents QueryDatabaseToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents DisableDevModeToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents GroupBoxLicence As System.Windows.Forms.GroupBox
    Friend WithEvents GroupBoxOptions As System.Windows.Forms.GroupBox
    Friend WithEvents AboutToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents SyncToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents txtLicenceGUID As System.Windows.Forms.TextBox
    Friend WithEvents BackendManagementToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents btnNewEmptyBackend As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents btnChangeBackend As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents btnUpdateBackend As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents btnDuplicateCurrentBackend As System.Windows.Forms.ToolStripMenuItem

End Class
