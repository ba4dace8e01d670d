<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmManualActivation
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmManualActivation))
        Me.lblInstructions = New C1.Win.C1SuperTooltip.C1SuperLabel()
        Me.txtKey = New C1.Win.C1Input.C1TextBox()
        Me.lblKey = New C1.Win.C1SuperTooltip.C1SuperLabel()
        Me.LblLicense = New C1.Win.C1SuperTooltip.C1SuperLabel()
        Me.txtLicense = New C1.Win.C1Input.C1TextBox()
        Me.cmdCancel = New C1.Win.C1Input.C1Button()
        Me.cmdOk = New C1.Win.C1Input.C1Button()
        Me.cmdLicenseFromWeb = New C1.Win.C1Input.C1Button()
        Me.cmdLicenseFromEmail = New C1.Win.C1Input.C1Button()
        Me.C1SuperLabel1 = New C1.Win.C1SuperTooltip.C1SuperLabel()
        CType(Me.txtKey, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtLicense, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'lblInstructions
        '
        Me.lblInstructions.Location = New System.Drawing.Point(12, 51)
        Me.lblInstructions.Name = "lblInstructions"
        Me.lblInstructions.Size = New System.Drawing.Size(834, 45)
        Me.lblInstructions.TabIndex = 0
        Me.lblInstructions.Text = resources.GetString("lblInstructions.Text")
        Me.lblInstructions.UseMnemonic = True
        '
        'txtKey
        '
        Me.txtKey.Location = New System.Drawing.Point(21, 111)
        Me.txtKey.Name = "txtKey"
        Me.txtKey.ReadOnly = True
        Me.txtKey.ScrollBars = System.Windows.Forms.ScrollBars.Horizontal
        Me.txtKey.Size = New System.Drawing.Size(827, 20)
        Me.txtKey.TabIndex = 0
        Me.txtKey.Tag = Nothing
        Me.txtKey.TextDetached = True
        '
        'lblKey
        '
        Me.lblKey.Location = New System.Drawing.Point(19, 91)
        Me.lblKey.Name = "lblKey"
        Me.lblKey.Size = New System.Drawing.Size(128, 20)
        Me.lblKey.TabIndex = 2
        Me.lblKey.Text = "Code:"
        Me.lblKey.UseMnemonic = True
        '
        'LblLicense
        '
        Me.LblLicense.Location = New System.Drawing.Point(19, 137)
        Me.LblLicense.Name = "LblLicense"
        Me.LblLicense.Size = New System.Drawing.Size(128, 18)
        Me.LblLicense.TabIndex = 4
        Me.LblLicense.Text = "License:"
        Me.LblLicense.UseMnemonic = True
        '
        'txtLicense
        '
        Me.txtLicense.Location = New System.Drawing.Point(21, 155)
        Me.txtLicense.Name = "txtLicense"
        Me.txtLicense.ScrollBars = System.Windows.Forms.ScrollBars.Horizontal
        Me.txtLicense.Size = New System.Drawing.Size(827, 20)
        Me.txtLicense.TabIndex = 1
        Me.txtLicense.Tag = Nothing
        Me.txtLicense.TextDetached = True
        '
        'cmdCancel
        '
        Me.cmdCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.cmdCancel.Location = New System.Drawing.Point(716, 185)
        Me.cmdCancel.Name = "cmdCancel"
        Me.cmdCancel.Size = New System.Drawing.Size(110, 22)
        Me.cmdCancel.TabIndex = 3
        Me.cmdCancel.Text = "&Cancel"
        Me.cmdCancel.UseVisualStyleBackColor = True
        Me.cmdCancel.VisualStyleBaseStyle = C1.Win.C1Input.VisualStyle.Office2007Blue
        '
        'cmdOk
        '
        Me.cmdOk.BackColor = System.Drawing.SystemColors.GradientInactiveCaption
        Me.cmdOk.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.cmdOk.Location = New System.Drawing.Point(600, 185)
        Me.cmdOk.Name = "cmdOk"
        Me.cmdOk.Size = New System.Drawing.Size(110, 22)
        Me.cmdOk.TabIndex = 2
        Me.cmdOk.Text = "&OK"
        Me.cmdOk.UseVisualStyleBackColor = False
        Me.cmdOk.VisualStyleBaseStyle = C1.Win.C1Input.VisualStyle.Office2007Blue
        '
        'cmdLicenseFromWeb
        '
        Me.cmdLicenseFromWeb.BackColor = System.Drawing.SystemColors.GradientInactiveCaption
        Me.cmdLicenseFromWeb.DialogResult = System.Windows.Forms.DialogResult.None
        Me.cmdLicenseFromWeb.Location = New System.Drawing.Point(43, 185)
        Me.cmdLicenseFromWeb.Name = "cmdLicenseFromWeb"
        Me.cmdLicenseFromWeb.Size = New System.Drawing.Size(161, 22)
        Me.cmdLicenseFromWeb.TabIndex = 5
        Me.cmdLicenseFromWeb.Text = "Get License Via Web"
        Me.cmdLicenseFromWeb.UseVisualStyleBackColor = False
        Me.cmdLicenseFromWeb.VisualStyleBaseStyle = C1.Win.C1Input.VisualStyle.Office2007Blue
        '
        'cmdLicenseFromEmail
        '
        Me.cmdLicenseFromEmail.BackColor = System.Drawing.SystemColors.GradientInactiveCaption
        Me.cmdLicenseFromEmail.DialogResult = System.Windows.Forms.DialogResult.None
        Me.cmdLicenseFromEmail.Location = New System.Drawing.Point(219, 185)
        Me.cmdLicenseFromEmail.Name = "cmdLicenseFromEmail"
        Me.cmdLicenseFromEmail.Size = New System.Drawing.Size(161, 22)
        Me.cmdLicenseFromEmail.TabIndex = 6
        Me.cmdLicenseFromEmail.Text = "Get License Via Email"
        Me.cmdLicenseFromEmail.UseVisualStyleBackColor = False
        Me.cmdLicenseFromEmail.VisualStyleBaseStyle = C1.Win.C1Input.VisualStyle.Office2007Blue
        '
        'C1SuperLabel1
        '
        Me.C1SuperLabel1.Location = New System.Drawing.Point(13, 13)
        Me.C1SuperLabel1.Name = "C1SuperLabel1"
        Me.C1SuperLabel1.Size = New System.Drawing.Size(834, 37)
        Me.C1SuperLabel1.TabIndex = 7
        Me.C1SuperLabel1.Text = "Internet access to our activation servers does not appear to be available at this " &
    "time.  Therefore, it will be necessary to manually activate your software."
        Me.C1SuperLabel1.UseMnemonic = True
        '
        'frmManualActivation
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.AutoSize = True
        Me.BackColor = System.Drawing.Color.FromArgb(CType(CType(234, Byte), Integer), CType(CType(241, Byte), Integer), CType(CType(250, Byte), Integer))
        Me.ClientSize = New System.Drawing.Size(860, 217)
        Me.Controls.Add(Me.C1SuperLabel1)
        Me.Controls.Add(Me.cmdLicenseFromEmail)
        Me.Controls.Add(Me.cmdLicenseFromWeb)
        Me.Controls.Add(Me.cmdOk)
        Me.Controls.Add(Me.cmdCancel)
        Me.Controls.Add(Me.LblLicense)
        Me.Controls.Add(Me.txtLicense)
        Me.Controls.Add(Me.lblKey)
        Me.Controls.Add(Me.txtKey)
        Me.Controls.Add(Me.lblInstructions)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmManualActivation"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Manual Activation"
        CType(Me.txtKey, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtLicense, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents lblInstructions As C1.Win.C1SuperTooltip.C1SuperLabel
    Friend WithEvents txtKey As C1.Win.C1Input.C1TextBox
    Friend WithEvents lblKey As C1.Win.C1SuperTooltip.C1SuperLabel
    Friend WithEvents LblLicense As C1.Win.C1SuperTooltip.C1SuperLabel
    Friend WithEvents txtLicense As C1.Win.C1Input.C1TextBox
    Friend WithEvents cmdCancel As C1.Win.C1Input.C1Button
    Friend WithEvents cmdOk As C1.Win.C1Input.C1Button
    Friend WithEvents cmdLicenseFromWeb As C1.Win.C1Input.C1Button
    Friend WithEvents cmdLicenseFromEmail As C1.Win.C1Input.C1Button
    Friend WithEvents C1SuperLabel1 As C1.Win.C1SuperTooltip.C1SuperLabel
End Class
