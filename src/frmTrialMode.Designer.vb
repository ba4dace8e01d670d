<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmTrialMode
	Inherits System.Windows.Forms.Form
#Region "Windows Form Designer generated code "
	<System.Diagnostics.DebuggerNonUserCode()> Public Sub New()
		MyBase.New()
		'This call is required by the Windows Form Designer.
		InitializeComponent()
	End Sub
	'Form overrides dispose to clean up the component list.
	<System.Diagnostics.DebuggerNonUserCode()> Protected Overloads Overrides Sub Dispose(ByVal Disposing As Boolean)
		If Disposing Then
			If Not components Is Nothing Then
				components.Dispose()
			End If
		End If
		MyBase.Dispose(Disposing)
	End Sub
	'Required by the Windows Form Designer
	Private components As System.ComponentModel.IContainer
	Public ToolTip1 As System.Windows.Forms.ToolTip
	Public WithEvents lblDaysLeft As System.Windows.Forms.Label
	Public WithEvents lblDaysLeft2 As System.Windows.Forms.Label
	Public WithEvents lblDaysLeft1 As System.Windows.Forms.Label
	Public WithEvents lblTrialMode As System.Windows.Forms.Label
	Public WithEvents frameAddIn As System.Windows.Forms.GroupBox
	'NOTE: The following procedure is required by the Windows Form Designer
	'It can be modified using the Windows Form Designer.
	'Do not modify it using the code editor.
	<System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
		Me.components = New System.ComponentModel.Container
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmTrialMode))
		Me.ToolTip1 = New System.Windows.Forms.ToolTip(components)
        Me.frameAddIn = New System.Windows.Forms.GroupBox
        Me.cmdContinueTrial = New C1.Win.C1Input.C1Button
        Me.cmdBoughtIt = New C1.Win.C1Input.C1Button
        Me.cmdReadyToBuy = New C1.Win.C1Input.C1Button
        Me.lblDaysLeft = New System.Windows.Forms.Label
        Me.lblDaysLeft2 = New System.Windows.Forms.Label
        Me.lblDaysLeft1 = New System.Windows.Forms.Label
        Me.lblTrialMode = New System.Windows.Forms.Label
        Me.frameAddIn.SuspendLayout()
        CType(Me.cmdContinueTrial, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.cmdBoughtIt, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.cmdReadyToBuy, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'frameAddIn
        '
        Me.frameAddIn.AutoSize = True
        Me.frameAddIn.BackColor = System.Drawing.SystemColors.GradientInactiveCaption
        Me.frameAddIn.Controls.Add(Me.cmdContinueTrial)
        Me.frameAddIn.Controls.Add(Me.cmdBoughtIt)
        Me.frameAddIn.Controls.Add(Me.cmdReadyToBuy)
        Me.frameAddIn.Controls.Add(Me.lblDaysLeft)
        Me.frameAddIn.Controls.Add(Me.lblDaysLeft2)
        Me.frameAddIn.Controls.Add(Me.lblDaysLeft1)
        Me.frameAddIn.Controls.Add(Me.lblTrialMode)
        Me.frameAddIn.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.frameAddIn.ForeColor = System.Drawing.SystemColors.ControlText
        Me.frameAddIn.Location = New System.Drawing.Point(10, 11)
        Me.frameAddIn.Margin = New System.Windows.Forms.Padding(2)
        Me.frameAddIn.Name = "frameAddIn"
        Me.frameAddIn.Padding = New System.Windows.Forms.Padding(0)
        Me.frameAddIn.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.frameAddIn.Size = New System.Drawing.Size(524, 188)
        Me.frameAddIn.TabIndex = 0
        Me.frameAddIn.TabStop = False
        Me.frameAddIn.Text = "Trial Mode For Add-In"
        '
        'cmdContinueTrial
        '
        Me.cmdContinueTrial.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.cmdContinueTrial.Location = New System.Drawing.Point(351, 141)
        Me.cmdContinueTrial.Margin = New System.Windows.Forms.Padding(2)
        Me.cmdContinueTrial.Name = "cmdContinueTrial"
        Me.cmdContinueTrial.Size = New System.Drawing.Size(112, 26)
        Me.cmdContinueTrial.TabIndex = 2
        Me.cmdContinueTrial.Text = "&Continue trial..."
        Me.cmdContinueTrial.UseVisualStyleBackColor = True
        Me.cmdContinueTrial.VisualStyleBaseStyle = C1.Win.C1Input.VisualStyle.Office2007Blue
        '
        'cmdBoughtIt
        '
        Me.cmdBoughtIt.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.cmdBoughtIt.Location = New System.Drawing.Point(200, 141)
        Me.cmdBoughtIt.Margin = New System.Windows.Forms.Padding(2)
        Me.cmdBoughtIt.Name = "cmdBoughtIt"
        Me.cmdBoughtIt.Size = New System.Drawing.Size(112, 26)
        Me.cmdBoughtIt.TabIndex = 1
        Me.cmdBoughtIt.Text = "&I bought it..."
        Me.cmdBoughtIt.UseVisualStyleBackColor = True
        Me.cmdBoughtIt.VisualStyleBaseStyle = C1.Win.C1Input.VisualStyle.Office2007Blue
        '
        'cmdReadyToBuy
        '
        Me.cmdReadyToBuy.Location = New System.Drawing.Point(42, 141)
        Me.cmdReadyToBuy.Margin = New System.Windows.Forms.Padding(2)
        Me.cmdReadyToBuy.Name = "cmdReadyToBuy"
        Me.cmdReadyToBuy.Size = New System.Drawing.Size(119, 26)
        Me.cmdReadyToBuy.TabIndex = 0
        Me.cmdReadyToBuy.Text = "I'm ready to &buy..."
        Me.cmdReadyToBuy.UseVisualStyleBackColor = True
        Me.cmdReadyToBuy.VisualStyleBaseStyle = C1.Win.C1Input.VisualStyle.Office2007Blue
        '
        'lblDaysLeft
        '
        Me.lblDaysLeft.AutoSize = True
        Me.lblDaysLeft.BackColor = System.Drawing.SystemColors.GradientInactiveCaption
        Me.lblDaysLeft.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblDaysLeft.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblDaysLeft.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblDaysLeft.Location = New System.Drawing.Point(116, 109)
        Me.lblDaysLeft.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.lblDaysLeft.Name = "lblDaysLeft"
        Me.lblDaysLeft.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblDaysLeft.Size = New System.Drawing.Size(21, 13)
        Me.lblDaysLeft.TabIndex = 7
        Me.lblDaysLeft.Text = "15"
        '
        'lblDaysLeft2
        '
        Me.lblDaysLeft2.AutoSize = True
        Me.lblDaysLeft2.BackColor = System.Drawing.SystemColors.GradientInactiveCaption
        Me.lblDaysLeft2.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblDaysLeft2.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblDaysLeft2.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblDaysLeft2.Location = New System.Drawing.Point(140, 109)
        Me.lblDaysLeft2.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.lblDaysLeft2.Name = "lblDaysLeft2"
        Me.lblDaysLeft2.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblDaysLeft2.Size = New System.Drawing.Size(320, 13)
        Me.lblDaysLeft2.TabIndex = 6
        Me.lblDaysLeft2.Text = "days left before your trial version expires.  Buy it today!"
        '
        'lblDaysLeft1
        '
        Me.lblDaysLeft1.AutoSize = True
        Me.lblDaysLeft1.BackColor = System.Drawing.SystemColors.GradientInactiveCaption
        Me.lblDaysLeft1.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblDaysLeft1.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblDaysLeft1.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblDaysLeft1.Location = New System.Drawing.Point(56, 109)
        Me.lblDaysLeft1.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.lblDaysLeft1.Name = "lblDaysLeft1"
        Me.lblDaysLeft1.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblDaysLeft1.Size = New System.Drawing.Size(61, 13)
        Me.lblDaysLeft1.TabIndex = 5
        Me.lblDaysLeft1.Text = "You have"
        '
        'lblTrialMode
        '
        Me.lblTrialMode.BackColor = System.Drawing.SystemColors.GradientInactiveCaption
        Me.lblTrialMode.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblTrialMode.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblTrialMode.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblTrialMode.Location = New System.Drawing.Point(8, 19)
        Me.lblTrialMode.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.lblTrialMode.Name = "lblTrialMode"
        Me.lblTrialMode.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblTrialMode.Size = New System.Drawing.Size(505, 92)
        Me.lblTrialMode.TabIndex = 1
        Me.lblTrialMode.Text = resources.GetString("lblTrialMode.Text")
        '
        'frmTrialMode
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.AutoSize = True
        Me.BackColor = System.Drawing.SystemColors.GradientInactiveCaption
        Me.ClientSize = New System.Drawing.Size(545, 210)
        Me.Controls.Add(Me.frameAddIn)
        Me.Cursor = System.Windows.Forms.Cursors.Default
        Me.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Location = New System.Drawing.Point(3, 29)
        Me.Margin = New System.Windows.Forms.Padding(2)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmTrialMode"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Trial Mode Detected"
        Me.frameAddIn.ResumeLayout(False)
        Me.frameAddIn.PerformLayout()
        CType(Me.cmdContinueTrial, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.cmdBoughtIt, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.cmdReadyToBuy, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

	End Sub
	Friend WithEvents cmdReadyToBuy As C1.Win.C1Input.C1Button
    Friend WithEvents cmdContinueTrial As C1.Win.C1Input.C1Button
    Friend WithEvents cmdBoughtIt As C1.Win.C1Input.C1Button
#End Region
End Class
