<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ucPCInputs
	Inherits ZaldaTix.WinForms.IContentControl

	'UserControl overrides dispose to clean up the component list.
	<System.Diagnostics.DebuggerNonUserCode()> _
	Protected Overrides Sub Dispose(ByVal disposing As Boolean)
		If disposing AndAlso components IsNot Nothing Then
			components.Dispose()
		End If
		MyBase.Dispose(disposing)
	End Sub

	'Required by the Windows Form Designer
	Private components As System.ComponentModel.IContainer

	'NOTE: The following procedure is required by the Windows Form Designer
	'It can be modified using the Windows Form Designer.  
	'Do not modify it using the code editor.
	<System.Diagnostics.DebuggerStepThrough()> _
	Private Sub InitializeComponent()
		Me.components = New System.ComponentModel.Container()
		Me.lblAccuracyPassScore = New System.Windows.Forms.Label()
		Me.lblRepeatPassScore = New System.Windows.Forms.Label()
		Me.txtAccuracyPassScore = New System.Windows.Forms.TextBox()
		Me.txtRepeatPassScore = New System.Windows.Forms.TextBox()
		Me.txtMaxOffset = New System.Windows.Forms.TextBox()
		Me.lblMaxOffset = New System.Windows.Forms.Label()
		Me.lnkCompFilter = New System.Windows.Forms.LinkLabel()
		Me.lblCompFilter = New System.Windows.Forms.Label()
		Me.lnkBasisFilter = New System.Windows.Forms.LinkLabel()
		Me.lblBasisFilter = New System.Windows.Forms.Label()
		Me.txtIntervalAdjustment = New System.Windows.Forms.TextBox()
		Me.chkUseDecimation = New System.Windows.Forms.CheckBox()
		Me.chkAdjustInterval = New System.Windows.Forms.CheckBox()
		Me.chkUseUpsampling = New System.Windows.Forms.CheckBox()
		Me.chkUsePadding = New System.Windows.Forms.CheckBox()
		Me.txtDecimation = New System.Windows.Forms.TextBox()
		Me.ttController = New System.Windows.Forms.ToolTip(Me.components)
		Me.pnlInputs = New System.Windows.Forms.Panel()
		Me.ucProfiles = New ZaldaTix.WinForms.ProfileSelector()
		Me.pnlInputs.SuspendLayout()
		Me.SuspendLayout()
		'
		'lblAccuracyPassScore
		'
		Me.lblAccuracyPassScore.AutoSize = True
		Me.lblAccuracyPassScore.Location = New System.Drawing.Point(5, 34)
		Me.lblAccuracyPassScore.Name = "lblAccuracyPassScore"
		Me.lblAccuracyPassScore.Size = New System.Drawing.Size(113, 13)
		Me.lblAccuracyPassScore.TabIndex = 2
		Me.lblAccuracyPassScore.Text = "lblAccuracyPassScore"
		'
		'lblRepeatPassScore
		'
		Me.lblRepeatPassScore.AutoSize = True
		Me.lblRepeatPassScore.Location = New System.Drawing.Point(5, 8)
		Me.lblRepeatPassScore.Name = "lblRepeatPassScore"
		Me.lblRepeatPassScore.Size = New System.Drawing.Size(103, 13)
		Me.lblRepeatPassScore.TabIndex = 0
		Me.lblRepeatPassScore.Text = "lblRepeatPassScore"
		'
		'txtAccuracyPassScore
		'
		Me.txtAccuracyPassScore.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
		Me.txtAccuracyPassScore.Location = New System.Drawing.Point(215, 31)
		Me.txtAccuracyPassScore.MaxLength = 2
		Me.txtAccuracyPassScore.Name = "txtAccuracyPassScore"
		Me.txtAccuracyPassScore.Size = New System.Drawing.Size(80, 20)
		Me.txtAccuracyPassScore.TabIndex = 3
		Me.txtAccuracyPassScore.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
		'
		'txtRepeatPassScore
		'
		Me.txtRepeatPassScore.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
		Me.txtRepeatPassScore.Location = New System.Drawing.Point(215, 5)
		Me.txtRepeatPassScore.MaxLength = 2
		Me.txtRepeatPassScore.Name = "txtRepeatPassScore"
		Me.txtRepeatPassScore.Size = New System.Drawing.Size(80, 20)
		Me.txtRepeatPassScore.TabIndex = 1
		Me.txtRepeatPassScore.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
		'
		'txtMaxOffset
		'
		Me.txtMaxOffset.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
		Me.txtMaxOffset.Location = New System.Drawing.Point(215, 57)
		Me.txtMaxOffset.Name = "txtMaxOffset"
		Me.txtMaxOffset.Size = New System.Drawing.Size(80, 20)
		Me.txtMaxOffset.TabIndex = 5
		Me.txtMaxOffset.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
		'
		'lblMaxOffset
		'
		Me.lblMaxOffset.AutoSize = True
		Me.lblMaxOffset.Location = New System.Drawing.Point(5, 60)
		Me.lblMaxOffset.Name = "lblMaxOffset"
		Me.lblMaxOffset.Size = New System.Drawing.Size(65, 13)
		Me.lblMaxOffset.TabIndex = 4
		Me.lblMaxOffset.Text = "lblMaxOffset"
		'
		'lnkCompFilter
		'
		Me.lnkCompFilter.AutoSize = True
		Me.lnkCompFilter.Location = New System.Drawing.Point(5, 224)
		Me.lnkCompFilter.Name = "lnkCompFilter"
		Me.lnkCompFilter.Size = New System.Drawing.Size(70, 13)
		Me.lnkCompFilter.TabIndex = 15
		Me.lnkCompFilter.TabStop = True
		Me.lnkCompFilter.Text = "lnkCompFilter"
		'
		'lblCompFilter
		'
		Me.lblCompFilter.AutoSize = True
		Me.lblCompFilter.Location = New System.Drawing.Point(5, 211)
		Me.lblCompFilter.Name = "lblCompFilter"
		Me.lblCompFilter.Size = New System.Drawing.Size(66, 13)
		Me.lblCompFilter.TabIndex = 14
		Me.lblCompFilter.Text = "lblCompFilter"
		'
		'lnkBasisFilter
		'
		Me.lnkBasisFilter.AutoSize = True
		Me.lnkBasisFilter.Location = New System.Drawing.Point(5, 194)
		Me.lnkBasisFilter.Name = "lnkBasisFilter"
		Me.lnkBasisFilter.Size = New System.Drawing.Size(68, 13)
		Me.lnkBasisFilter.TabIndex = 13
		Me.lnkBasisFilter.TabStop = True
		Me.lnkBasisFilter.Text = "lnkBasisFilter"
		'
		'lblBasisFilter
		'
		Me.lblBasisFilter.AutoSize = True
		Me.lblBasisFilter.Location = New System.Drawing.Point(5, 181)
		Me.lblBasisFilter.Name = "lblBasisFilter"
		Me.lblBasisFilter.Size = New System.Drawing.Size(64, 13)
		Me.lblBasisFilter.TabIndex = 12
		Me.lblBasisFilter.Text = "lblBasisFilter"
		'
		'txtIntervalAdjustment
		'
		Me.txtIntervalAdjustment.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
		Me.txtIntervalAdjustment.Enabled = False
		Me.txtIntervalAdjustment.Location = New System.Drawing.Point(215, 109)
		Me.txtIntervalAdjustment.Name = "txtIntervalAdjustment"
		Me.txtIntervalAdjustment.Size = New System.Drawing.Size(80, 20)
		Me.txtIntervalAdjustment.TabIndex = 9
		Me.txtIntervalAdjustment.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
		'
		'chkUseDecimation
		'
		Me.chkUseDecimation.AutoSize = True
		Me.chkUseDecimation.Location = New System.Drawing.Point(8, 85)
		Me.chkUseDecimation.Name = "chkUseDecimation"
		Me.chkUseDecimation.Size = New System.Drawing.Size(116, 17)
		Me.chkUseDecimation.TabIndex = 6
		Me.chkUseDecimation.Text = "chkUseDecimation"
		Me.chkUseDecimation.UseVisualStyleBackColor = True
		'
		'chkAdjustInterval
		'
		Me.chkAdjustInterval.AutoSize = True
		Me.chkAdjustInterval.Location = New System.Drawing.Point(8, 111)
		Me.chkAdjustInterval.Name = "chkAdjustInterval"
		Me.chkAdjustInterval.Size = New System.Drawing.Size(108, 17)
		Me.chkAdjustInterval.TabIndex = 8
		Me.chkAdjustInterval.Text = "chkAdjustInterval"
		Me.chkAdjustInterval.UseVisualStyleBackColor = True
		'
		'chkUseUpsampling
		'
		Me.chkUseUpsampling.AutoSize = True
		Me.chkUseUpsampling.Location = New System.Drawing.Point(8, 161)
		Me.chkUseUpsampling.Name = "chkUseUpsampling"
		Me.chkUseUpsampling.Size = New System.Drawing.Size(118, 17)
		Me.chkUseUpsampling.TabIndex = 11
		Me.chkUseUpsampling.Text = "chkUseUpsampling"
		Me.chkUseUpsampling.UseVisualStyleBackColor = True
		'
		'chkUsePadding
		'
		Me.chkUsePadding.AutoSize = True
		Me.chkUsePadding.Location = New System.Drawing.Point(8, 136)
		Me.chkUsePadding.Name = "chkUsePadding"
		Me.chkUsePadding.Size = New System.Drawing.Size(102, 17)
		Me.chkUsePadding.TabIndex = 10
		Me.chkUsePadding.Text = "chkUsePadding"
		Me.chkUsePadding.UseVisualStyleBackColor = True
		'
		'txtDecimation
		'
		Me.txtDecimation.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
		Me.txtDecimation.Enabled = False
		Me.txtDecimation.Location = New System.Drawing.Point(215, 83)
		Me.txtDecimation.Name = "txtDecimation"
		Me.txtDecimation.Size = New System.Drawing.Size(80, 20)
		Me.txtDecimation.TabIndex = 7
		Me.txtDecimation.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
		'
		'pnlInputs
		'
		Me.pnlInputs.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
		Me.pnlInputs.AutoScroll = True
		Me.pnlInputs.BackColor = System.Drawing.SystemColors.Control
		Me.pnlInputs.Controls.Add(Me.lblAccuracyPassScore)
		Me.pnlInputs.Controls.Add(Me.lblRepeatPassScore)
		Me.pnlInputs.Controls.Add(Me.txtDecimation)
		Me.pnlInputs.Controls.Add(Me.txtAccuracyPassScore)
		Me.pnlInputs.Controls.Add(Me.chkUsePadding)
		Me.pnlInputs.Controls.Add(Me.txtRepeatPassScore)
		Me.pnlInputs.Controls.Add(Me.chkUseUpsampling)
		Me.pnlInputs.Controls.Add(Me.txtMaxOffset)
		Me.pnlInputs.Controls.Add(Me.chkAdjustInterval)
		Me.pnlInputs.Controls.Add(Me.lblMaxOffset)
		Me.pnlInputs.Controls.Add(Me.chkUseDecimation)
		Me.pnlInputs.Controls.Add(Me.lnkCompFilter)
		Me.pnlInputs.Controls.Add(Me.txtIntervalAdjustment)
		Me.pnlInputs.Controls.Add(Me.lblCompFilter)
		Me.pnlInputs.Controls.Add(Me.lblBasisFilter)
		Me.pnlInputs.Controls.Add(Me.lnkBasisFilter)
		Me.pnlInputs.Location = New System.Drawing.Point(1, 1)
		Me.pnlInputs.Margin = New System.Windows.Forms.Padding(1)
		Me.pnlInputs.Name = "pnlInputs"
		Me.pnlInputs.Padding = New System.Windows.Forms.Padding(2)
		Me.pnlInputs.Size = New System.Drawing.Size(300, 498)
		Me.pnlInputs.TabIndex = 0
		'
		'ucProfiles
		'
		Me.ucProfiles.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
		Me.ucProfiles.AllowMultipleBasis = True
		Me.ucProfiles.AllowStandalone250Filter = False
		Me.ucProfiles.Appearance.BackColor = System.Drawing.Color.White
		Me.ucProfiles.Appearance.Options.UseBackColor = True
		Me.ucProfiles.Location = New System.Drawing.Point(305, 0)
		Me.ucProfiles.LookAndFeel.UseDefaultLookAndFeel = False
		Me.ucProfiles.Name = "ucProfiles"
		Me.ucProfiles.Size = New System.Drawing.Size(494, 500)
		Me.ucProfiles.TabIndex = 1
		'
		'ucPCInputs
		'
		Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
		Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
		Me.BackColor = System.Drawing.Color.White
		Me.Controls.Add(Me.pnlInputs)
		Me.Controls.Add(Me.ucProfiles)
		Me.Name = "ucPCInputs"
		Me.Size = New System.Drawing.Size(800, 500)
		Me.pnlInputs.ResumeLayout(False)
		Me.pnlInputs.PerformLayout()
		Me.ResumeLayout(False)

	End Sub

	Private WithEvents ucProfiles As ProfileSelector
	Private WithEvents txtMaxOffset As System.Windows.Forms.TextBox
	Private WithEvents lblMaxOffset As System.Windows.Forms.Label
	Private WithEvents lnkCompFilter As System.Windows.Forms.LinkLabel
	Private WithEvents lblCompFilter As System.Windows.Forms.Label
	Private WithEvents lnkBasisFilter As System.Windows.Forms.LinkLabel
	Private WithEvents lblBasisFilter As System.Windows.Forms.Label
	Private WithEvents txtIntervalAdjustment As System.Windows.Forms.TextBox
	Private WithEvents chkUseDecimation As System.Windows.Forms.CheckBox
	Private WithEvents chkAdjustInterval As System.Windows.Forms.CheckBox
	Private WithEvents chkUseUpsampling As System.Windows.Forms.CheckBox
	Private WithEvents chkUsePadding As System.Windows.Forms.CheckBox
	Private WithEvents txtDecimation As System.Windows.Forms.TextBox
	Private WithEvents txtAccuracyPassScore As System.Windows.Forms.TextBox
	Private WithEvents txtRepeatPassScore As System.Windows.Forms.TextBox
	Private WithEvents ttController As System.Windows.Forms.ToolTip
	Private WithEvents lblAccuracyPassScore As System.Windows.Forms.Label
	Private WithEvents lblRepeatPassScore As System.Windows.Forms.Label
	Private WithEvents pnlInputs As System.Windows.Forms.Panel
End Class
