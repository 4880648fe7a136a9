<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FormSync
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
        Dim Label2 As System.Windows.Forms.Label
        Dim Label3 As System.Windows.Forms.Label
        Dim Label4 As System.Windows.Forms.Label
        Dim Label6 As System.Windows.Forms.Label
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FormSync))
        Dim Label7 As System.Windows.Forms.Label
        Me.txtLog = New System.Windows.Forms.TextBox()
        Me.btnStartSync = New System.Windows.Forms.Button()
        Me.StatusStrip1 = New System.Windows.Forms.StatusStrip()
        Me.lblAzureAppServiceAddress = New System.Windows.Forms.ToolStripStatusLabel()
        Me.prbSyncWorks = New System.Windows.Forms.ProgressBar()
        Me.prbSyncDocuments = New System.Windows.Forms.ProgressBar()
        Me.lblSyncWorksPerc = New System.Windows.Forms.Label()
        Me.lblSyncDocumentsPerc = New System.Windows.Forms.Label()
        Me.prbSyncHangingPlans = New System.Windows.Forms.ProgressBar()
        Me.lblSyncHangingPlansPerc = New System.Windows.Forms.Label()
        Me.lblSyncHangingPlanItemsPerc = New System.Windows.Forms.Label()
        Me.prbSyncHangingPlanItems = New System.Windows.Forms.ProgressBar()
        Me.btnCancelSync = New System.Windows.Forms.Button()
        Me.lblSyncContactsPerc = New System.Windows.Forms.Label()
        Me.prbSyncContacts = New System.Windows.Forms.ProgressBar()
        Label1 = New System.Windows.Forms.Label()
        Label2 = New System.Windows.Forms.Label()
        Label3 = New System.Windows.Forms.Label()
        Label4 = New System.Windows.Forms.Label()
        Label6 = New System.Windows.Forms.Label()
        Label7 = New System.Windows.Forms.Label()
        Me.StatusStrip1.SuspendLayout()
        Me.SuspendLayout()
        '
        'Label1
        '
        Label1.AutoSize = True
        Label1.Location = New System.Drawing.Point(12, 296)
        Label1.Name = "Label1"
        Label1.Size = New System.Drawing.Size(52, 13)
        Label1.TabIndex = 1
        Label1.Text = "Sync Log"
        '
        'Label2
        '
        Label2.AutoSize = True
        Label2.Location = New System.Drawing.Point(12, 92)
        Label2.Name = "Label2"
        Label2.Size = New System.Drawing.Size(62, 13)
        Label2.TabIndex = 5
        Label2.Text = "Sync works"
        '
        'Label3
        '
        Label3.AutoSize = True
        Label3.Location = New System.Drawing.Point(12, 134)
        Label3.Name = "Label3"
        Label3.Size = New System.Drawing.Size(86, 13)
        Label3.TabIndex = 7
        Label3.Text = "Sync documents"
        '
        'Label4
        '
        Label4.AutoSize = True
        Label4.Location = New System.Drawing.Point(12, 176)
        Label4.Name = "Label4"
        Label4.Size = New System.Drawing.Size(100, 13)
        Label4.TabIndex = 11
        Label4.Text = "Sync hanging plans"
        '
        'Label6
        '
        Label6.AutoSize = True
        Label6.Location = New System.Drawing.Point(12, 218)
        Label6.Name = "Label6"
        Label6.Size = New System.Drawing.Size(122, 13)
        Label6.TabIndex = 14
        Label6.Text = "Sync hanging plan items"
        '
        'txtLog
        '
        Me.txtLog.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        Me.txtLog.Location = New System.Drawing.Point(12, 312)
        Me.txtLog.Multiline = True
        Me.txtLog.Name = "txtLog"
        Me.txtLog.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.txtLog.Size = New System.Drawing.Size(460, 213)
        Me.txtLog.TabIndex = 0
        '
        'btnStartSync
        '
        Me.btnStartSync.Location = New System.Drawing.Point(12, 12)
        Me.btnStartSync.Name = "btnStartSync"
        Me.btnStartSync.Size = New System.Drawing.Size(75, 23)
        Me.btnStartSync.TabIndex = 2
        Me.btnStartSync.Text = "Start Sync"
        Me.btnStartSync.UseVisualStyleBackColor = True
        '
        'StatusStrip1
        '
        Me.StatusStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.lblAzureAppServiceAddress})
        Me.StatusStrip1.Location = New System.Drawing.Point(0, 528)
        Me.StatusStrip1.Name = "StatusStrip1"
        Me.StatusStrip1.Size = New System.Drawing.Size(484, 22)
        Me.StatusStrip1.TabIndex = 3
        Me.StatusStrip1.Text = "StatusStrip1"
        '
        'lblAzureAppServiceAddress
        '
        Me.lblAzureAppServiceAddress.Name = "lblAzureAppServiceAddress"
        Me.lblAzureAppServiceAddress.Size = New System.Drawing.Size(249, 17)
        Me.lblAzureAppServiceAddress.Text = "https://syncservice.example"
        '
        'prbSyncWorks
        '
        Me.prbSyncWorks.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.prbSyncWorks.Location = New System.Drawing.Point(12, 108)
        Me.prbSyncWorks.Name = "prbSyncWorks"
        Me.prbSyncWorks.Size = New System.Drawing.Size(415, 23)
        Me.prbSyncWorks.TabIndex = 4
        '
        'prbSyncDocuments
        '
        Me.prbSyncDocuments.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.prbSyncDocuments.Location = New System.Drawing.Point(12, 150)
        Me.prbSyncDocuments.Name = "prbSyncDocuments"
        Me.prbSyncDocuments.Size = New System.Drawing.Size(415, 23)
        Me.prbSyncDocuments.TabIndex = 6
        '
        'lblSyncWorksPerc
        '
        Me.lblSyncWorksPerc.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblSyncWorksPerc.Location = New System.Drawing.Point(433, 108)
        Me.lblSyncWorksPerc.Name = "lblSyncWorksPerc"
        Me.lblSyncWorksPerc.Size = New System.Drawing.Size(39, 23)
        Me.lblSyncWorksPerc.TabIndex = 8
        Me.lblSyncWorksPerc.Text = "0%"
        Me.lblSyncWorksPerc.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lblSyncDocumentsPerc
        '
        Me.lblSyncDocumentsPerc.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblSyncDocumentsPerc.Location = New System.Drawing.Point(433, 150)
        Me.lblSyncDocumentsPerc.Name = "lblSyncDocumentsPerc"
        Me.lblSyncDocumentsPerc.Size = New System.Drawing.Size(39, 23)
        Me.lblSyncDocumentsPerc.TabIndex = 9
        Me.lblSyncDocumentsPerc.Text = "0%"
        Me.lblSyncDocumentsPerc.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'prbSyncHangingPlans
        '
        Me.prbSyncHangingPlans.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.prbSyncHangingPlans.Location = New System.Drawing.Point(12, 192)
        Me.prbSyncHangingPlans.Name = "prbSyncHangingPlans"
        Me.prbSyncHangingPlans.Size = New System.Drawing.Size(415, 23)
        Me.prbSyncHangingPlans.TabIndex = 10
        '
        'lblSyncHangingPlansPerc
        '
        Me.lblSyncHangingPlansPerc.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblSyncHangingPlansPerc.Location = New System.Drawing.Point(433, 192)
        Me.lblSyncHangingPlansPerc.Name = "lblSyncHangingPlansPerc"
        Me.lblSyncHangingPlansPerc.Size = New System.Drawing.Size(39, 23)
        Me.lblSyncHangingPlansPerc.TabIndex = 12
        Me.lblSyncHangingPlansPerc.Text = "0%"
        Me.lblSyncHangingPlansPerc.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lblSyncHangingPlanItemsPerc
        '
        Me.lblSyncHangingPlanItemsPerc.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblSyncHangingPlanItemsPerc.Location = New System.Drawing.Point(433, 234)
        Me.lblSyncHangingPlanItemsPerc.Name = "lblSyncHangingPlanItemsPerc"
        Me.lblSyncHangingPlanItemsPerc.Size = New System.Drawing.Size(39, 23)
        Me.lblSyncHangingPlanItemsPerc.TabIndex = 15
        Me.lblSyncHangingPlanItemsPerc.Text = "0%"
        Me.lblSyncHangingPlanItemsPerc.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'prbSyncHangingPlanItems
        '
        Me.prbSyncHangingPlanItems.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.prbSyncHangingPlanItems.Location = New System.Drawing.Point(12, 234)
        Me.prbSyncHangingPlanItems.Name = "prbSyncHangingPlanItems"
        Me.prbSyncHangingPlanItems.Size = New System.Drawing.Size(415, 23)
        Me.prbSyncHangingPlanItems.TabIndex = 13
        '
        'btnCancelSync
        '
        Me.btnCancelSync.Location = New System.Drawing.Point(93, 12)
        Me.btnCancelSync.Name = "btnCancelSync"
        Me.btnCancelSync.Size = New System.Drawing.Size(75, 23)
        Me.btnCancelSync.TabIndex = 16
        Me.btnCancelSync.Text = "Cancel"
        Me.btnCancelSync.UseVisualStyleBackColor = True
        '
        'lblSyncContactsPerc
        '
        Me.lblSyncContactsPerc.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblSyncContactsPerc.Location = New System.Drawing.Point(433, 66)
        Me.lblSyncContactsPerc.Name = "lblSyncContactsPerc"
        Me.lblSyncContactsPerc.Size = New System.Drawing.Size(39, 23)
        Me.lblSyncContactsPerc.TabIndex = 19
        Me.lblSyncContactsPerc.Text = "0%"
        Me.lblSyncContactsPerc.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'Label7
        '
        Label7.AutoSize = True
        Label7.Location = New System.Drawing.Point(12, 50)
        Label7.Name = "Label7"
        Label7.Size = New System.Drawing.Size(75, 13)
        Label7.TabIndex = 18
        Label7.Text = "Sync contacts"
        '
        'prbSyncContacts
        '
        Me.prbSyncContacts.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.prbSyncContacts.Location = New System.Drawing.Point(12, 66)
        Me.prbSyncContacts.Name = "prbSyncContacts"
        Me.prbSyncContacts.Size = New System.Drawing.Size(415, 23)
        Me.prbSyncContacts.TabIndex = 17
        '
        'FormSync
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(484, 550)
        Me.Controls.Add(Me.lblSyncContactsPerc)
        Me.Controls.Add(Label7)
        Me.Controls.Add(Me.prbSyncContacts)
        Me.Controls.Add(Me.btnCancelSync)
        Me.Controls.Add(Me.lblSyncHangingPlanItemsPerc)
        Me.Controls.Add(Label6)
        Me.Controls.Add(Me.prbSyncHangingPlanItems)
        Me.Controls.Add(Me.lblSyncHangingPlansPerc)
        Me.Controls.Add(Label4)
        Me.Controls.Add(Me.prbSyncHangingPlans)
        Me.Controls.Add(Me.lblSyncDocumentsPerc)
        Me.Controls.Add(Me.lblSyncWorksPerc)
        Me.Controls.Add(Label3)
        Me.Controls.Add(Me.prbSyncDocuments)
        Me.Controls.Add(Label2)
        Me.Controls.Add(Me.prbSyncWorks)
        Me.Controls.Add(Me.StatusStrip1)
        Me.Controls.Add(Me.btnStartSync)
        Me.Controls.Add(Label1)
        Me.Controls.Add(Me.txtLog)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MinimizeBox = False
        Me.MinimumSize = New System.Drawing.Size(500, 300)
        Me.Name = "FormSync"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Sync"
        Me.StatusStrip1.ResumeLayout(False)
        Me.StatusStrip1.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents txtLog As TextBox
    Friend WithEvents btnStartSync As Button
    Friend WithEvents StatusStrip1 As StatusStrip
    Friend WithEvents lblAzureAppServiceAddress As ToolStripStatusLabel
    Friend WithEvents prbSyncWorks As ProgressBar
    Friend WithEvents prbSyncDocuments As ProgressBar
    Friend WithEvents lblSyncWorksPerc As Label
    Friend WithEvents lblSyncDocumentsPerc As Label
    Friend WithEvents prbSyncHangingPlans As ProgressBar
    Friend WithEvents lblSyncHangingPlansPerc As Label
    Friend WithEvents lblSyncHangingPlanItemsPerc As Label
    Friend WithEvents prbSyncHangingPlanItems As ProgressBar
    Friend WithEvents btnCancelSync As Button
    Friend WithEvents lblSyncContactsPerc As Label
    Friend WithEvents prbSyncContacts As ProgressBar
End Class
