<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FormLicenceKey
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
        Me.Label1 = New System.Windows.Forms.Label()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.lblExpirationDescr = New System.Windows.Forms.Label()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.txtLicence1 = New System.Windows.Forms.TextBox()
        Me.txtLicence2 = New System.Windows.Forms.TextBox()
        Me.txtLicence3 = New System.Windows.Forms.TextBox()
        Me.txtLicence4 = New System.Windows.Forms.TextBox()
        Me.btnOK = New System.Windows.Forms.Button()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.Label7 = New System.Windows.Forms.Label()
        Me.Label8 = New System.Windows.Forms.Label()
        Me.lblSerialNumber = New System.Windows.Forms.Label()
        Me.lblEdition = New System.Windows.Forms.Label()
        Me.lblExpiration = New System.Windows.Forms.Label()
        Me.lblModule = New System.Windows.Forms.Label()
        Me.SuspendLayout()
        '
        'Label1
        '
        Me.Label1.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.Label1.AutoSize = True
        Me.Label1.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label1.Location = New System.Drawing.Point(14, 24)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(118, 13)
        Me.Label1.TabIndex = 0
        Me.Label1.Text = "Ihre Seriennummer"
        '
        'Label2
        '
        Me.Label2.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.Label2.AutoSize = True
        Me.Label2.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label2.Location = New System.Drawing.Point(14, 54)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(113, 13)
        Me.Label2.TabIndex = 1
        Me.Label2.Text = "Ihr Lizenzschlüssel"
        '
        'Label3
        '
        Me.Label3.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.Label3.AutoSize = True
        Me.Label3.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label3.Location = New System.Drawing.Point(14, 110)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(48, 13)
        Me.Label3.TabIndex = 2
        Me.Label3.Text = "Module"
        '
        'lblExpirationDescr
        '
        Me.lblExpirationDescr.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.lblExpirationDescr.AutoSize = True
        Me.lblExpirationDescr.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblExpirationDescr.Location = New System.Drawing.Point(14, 156)
        Me.lblExpirationDescr.Name = "lblExpirationDescr"
        Me.lblExpirationDescr.Size = New System.Drawing.Size(80, 13)
        Me.lblExpirationDescr.TabIndex = 3
        Me.lblExpirationDescr.Text = "Ablaufdatum"
        '
        'Label5
        '
        Me.Label5.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.Label5.AutoSize = True
        Me.Label5.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label5.Location = New System.Drawing.Point(14, 84)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(45, 13)
        Me.Label5.TabIndex = 4
        Me.Label5.Text = "Edition"
        '
        'txtLicence1
        '
        Me.txtLicence1.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.txtLicence1.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtLicence1.ForeColor = System.Drawing.Color.SteelBlue
        Me.txtLicence1.Location = New System.Drawing.Point(171, 51)
        Me.txtLicence1.Name = "txtLicence1"
        Me.txtLicence1.Size = New System.Drawing.Size(56, 21)
        Me.txtLicence1.TabIndex = 5
        Me.txtLicence1.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        '
        'txtLicence2
        '
        Me.txtLicence2.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.txtLicence2.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtLicence2.ForeColor = System.Drawing.Color.SteelBlue
        Me.txtLicence2.Location = New System.Drawing.Point(242, 51)
        Me.txtLicence2.Name = "txtLicence2"
        Me.txtLicence2.Size = New System.Drawing.Size(47, 21)
        Me.txtLicence2.TabIndex = 6
        Me.txtLicence2.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        '
        'txtLicence3
        '
        Me.txtLicence3.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.txtLicence3.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtLicence3.ForeColor = System.Drawing.Color.SteelBlue
        Me.txtLicence3.Location = New System.Drawing.Point(304, 51)
        Me.txtLicence3.Name = "txtLicence3"
        Me.txtLicence3.Size = New System.Drawing.Size(55, 21)
        Me.txtLicence3.TabIndex = 7
        Me.txtLicence3.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        '
        'txtLicence4
        '
        Me.txtLicence4.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.txtLicence4.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtLicence4.ForeColor = System.Drawing.Color.SteelBlue
        Me.txtLicence4.Location = New System.Drawing.Point(374, 51)
        Me.txtLicence4.Name = "txtLicence4"
        Me.txtLicence4.Size = New System.Drawing.Size(68, 21)
        Me.txtLicence4.TabIndex = 8
        Me.txtLicence4.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        '
        'btnOK
        '
        Me.btnOK.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.btnOK.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnOK.Location = New System.Drawing.Point(452, 50)
        Me.btnOK.Name = "btnOK"
        Me.btnOK.Size = New System.Drawing.Size(75, 23)
        Me.btnOK.TabIndex = 9
        Me.btnOK.Text = "Eintragen"
        Me.btnOK.UseVisualStyleBackColor = True
        '
        'Label6
        '
        Me.Label6.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.Label6.AutoSize = True
        Me.Label6.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label6.ForeColor = System.Drawing.Color.SteelBlue
        Me.Label6.Location = New System.Drawing.Point(229, 55)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(12, 13)
        Me.Label6.TabIndex = 10
        Me.Label6.Text = "-"
        '
        'Label7
        '
        Me.Label7.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.Label7.AutoSize = True
        Me.Label7.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label7.ForeColor = System.Drawing.Color.SteelBlue
        Me.Label7.Location = New System.Drawing.Point(361, 55)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(12, 13)
        Me.Label7.TabIndex = 11
        Me.Label7.Text = "-"
        '
        'Label8
        '
        Me.Label8.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.Label8.AutoSize = True
        Me.Label8.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label8.ForeColor = System.Drawing.Color.SteelBlue
        Me.Label8.Location = New System.Drawing.Point(292, 55)
        Me.Label8.Name = "Label8"
        Me.Label8.Size = New System.Drawing.Size(12, 13)
        Me.Label8.TabIndex = 12
        Me.Label8.Text = "-"
        '
        'lblSerialNumber
        '
        Me.lblSerialNumber.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.lblSerialNumber.AutoSize = True
        Me.lblSerialNumber.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblSerialNumber.ForeColor = System.Drawing.Color.SteelBlue
        Me.lblSerialNumber.Location = New System.Drawing.Point(173, 24)
        Me.lblSerialNumber.Name = "lblSerialNumber"
        Me.lblSerialNumber.Size = New System.Drawing.Size(52, 13)
        Me.lblSerialNumber.TabIndex = 13
        Me.lblSerialNumber.Text = "Serien#"
        '
        'lblEdition
        '
        Me.lblEdition.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.lblEdition.AutoSize = True
        Me.lblEdition.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblEdition.ForeColor = System.Drawing.Color.SteelBlue
        Me.lblEdition.Location = New System.Drawing.Point(173, 84)
        Me.lblEdition.Name = "lblEdition"
        Me.lblEdition.Size = New System.Drawing.Size(45, 13)
        Me.lblEdition.TabIndex = 14
        Me.lblEdition.Text = "Edition"
        '
        'lblExpiration
        '
        Me.lblExpiration.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.lblExpiration.AutoSize = True
        Me.lblExpiration.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblExpiration.ForeColor = System.Drawing.Color.SteelBlue
        Me.lblExpiration.Location = New System.Drawing.Point(173, 156)
        Me.lblExpiration.Name = "lblExpiration"
        Me.lblExpiration.Size = New System.Drawing.Size(69, 13)
        Me.lblExpiration.TabIndex = 15
        Me.lblExpiration.Text = "01.01.2017"
        '
        'lblModule
        '
        Me.lblModule.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.lblModule.AutoSize = True
        Me.lblModule.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblModule.ForeColor = System.Drawing.Color.SteelBlue
        Me.lblModule.Location = New System.Drawing.Point(173, 109)
        Me.lblModule.MaximumSize = New System.Drawing.Size(350, 40)
        Me.lblModule.MinimumSize = New System.Drawing.Size(350, 40)
        Me.lblModule.Name = "lblModule"
        Me.lblModule.Size = New System.Drawing.Size(350, 40)
        Me.lblModule.TabIndex = 16
        Me.lblModule.Text = "Module"
        '
        'FormLicenceKey
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.lblModule)
        Me.Controls.Add(Me.lblExpiration)
        Me.Controls.Add(Me.lblEdition)
        Me.Controls.Add(Me.lblSerialNumber)
        Me.Controls.Add(Me.Label8)
        Me.Controls.Add(Me.Label7)
        Me.Controls.Add(Me.Label6)
        Me.Controls.Add(Me.btnOK)
        Me.Controls.Add(Me.txtLicence4)
        Me.Controls.Add(Me.txtLicence3)
        Me.Controls.Add(Me.txtLicence2)
        Me.Controls.Add(Me.txtLicence1)
        Me.Controls.Add(Me.Label5)
        Me.Controls.Add(Me.lblExpirationDescr)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.Label1)
        Me.MaximumSize = New System.Drawing.Size(546, 204)
        Me.MinimumSize = New System.Drawing.Size(546, 204)
        Me.Name = "FormLicenceKey"
        Me.Size = New System.Drawing.Size(546, 204)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents lblExpirationDescr As System.Windows.Forms.Label
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents txtLicence1 As System.Windows.Forms.TextBox
    Friend WithEvents txtLicence2 As System.Windows.Forms.TextBox
    Friend WithEvents txtLicence3 As System.Windows.Forms.TextBox
    Friend WithEvents txtLicence4 As System.Windows.Forms.TextBox
    Friend WithEvents btnOK As System.Windows.Forms.Button
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents Label7 As System.Windows.Forms.Label
    Friend WithEvents Label8 As System.Windows.Forms.Label
    Friend WithEvents lblSerialNumber As System.Windows.Forms.Label
    Friend WithEvents lblEdition As System.Windows.Forms.Label
    Friend WithEvents lblExpiration As System.Windows.Forms.Label
    Friend WithEvents lblModule As System.Windows.Forms.Label
End Class
