<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ucAPSInputs
    Inherits ZaldaTix.WinForms.IContentControl

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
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
        Me.components = New System.ComponentModel.Container()
        Me.ddProfileLocation = New System.Windows.Forms.ComboBox()
        Me.txtMaxOffset = New System.Windows.Forms.TextBox()
        Me.lblProfileLocation = New System.Windows.Forms.Label()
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
        Me.ucProfiles = New ZaldaTix.WinForms.ProfileSelector()
        Me.ttController = New System.Windows.Forms.ToolTip(Me.components)
        Me.pnlInputs = New System.Windows.Forms.Panel()
        Me.pnlInputs.SuspendLayout()
        Me.SuspendLayout()
        '
        'ddProfileLocation
        '
        Me.ddProfileLocation.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ddProfileLocation.FormattingEnabled = True
        Me.ddProfileLocation.Location = New System.Drawing.Point(202, 5)
        Me.ddProfileLocation.Name = "ddProfileLocation"
        Me.ddProfileLocation.Size = New System.Drawing.Size(93, 21)
        Me.ddProfileLocation.TabIndex = 1
        '
        'txtMaxOffset
        '
        Me.txtMaxOffset.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtMaxOffset.Location = New System.Drawing.Point(202, 32)
        Me.txtMaxOffset.Name = "txtMaxOffset"
        Me.txtMaxOffset.Size = New System.Drawing.Size(93, 20)
        Me.txtMaxOffset.TabIndex = 3
        Me.txtMaxOffset.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'lblProfileLocation
        '
        Me.lblProfileLocation.AutoSize = True
        Me.lblProfileLocation.Location = New System.Drawing.Point(5, 8)
        Me.lblProfileLocation.Name = "lblProfileLocation"
        Me.lblProfileLocation.Size = New System.Drawing.Size(87, 13)
        Me.lblProfileLocation.TabIndex = 0
        Me.lblProfileLocation.Text = "lblProfileLocation"
        '
        'lblMaxOffset
        '
        Me.lblMaxOffset.AutoSize = True
        Me.lblMaxOffset.Location = New System.Drawing.Point(5, 35)
        Me.lblMaxOffset.Name = "lblMaxOffset"
        Me.lblMaxOffset.Size = New System.Drawing.Size(65, 13)
        Me.lblMaxOffset.TabIndex = 2
        Me.lblMaxOffset.Text = "lblMaxOffset"
        '
        'lnkCompFilter
        '
        Me.lnkCompFilter.AutoSize = True
        Me.lnkCompFilter.Location = New System.Drawing.Point(5, 223)
        Me.lnkCompFilter.Name = "lnkCompFilter"
        Me.lnkCompFilter.Size = New System.Drawing.Size(70, 13)
        Me.lnkCompFilter.TabIndex = 13
        Me.lnkCompFilter.TabStop = True
        Me.lnkCompFilter.Text = "lnkCompFilter"
        '
        'lblCompFilter
        '
        Me.lblCompFilter.AutoSize = True
        Me.lblCompFilter.Location = New System.Drawing.Point(5, 205)
        Me.lblCompFilter.Name = "lblCompFilter"
        Me.lblCompFilter.Size = New System.Drawing.Size(66, 13)
        Me.lblCompFilter.TabIndex = 12
        Me.lblCompFilter.Text = "lblCompFilter"
        '
        'lnkBasisFilter
        '
        Me.lnkBasisFilter.AutoSize = True
        Me.lnkBasisFilter.Location = New System.Drawing.Point(5, 183)
        Me.lnkBasisFilter.Name = "lnkBasisFilter"
        Me.lnkBasisFilter.Size = New System.Drawing.Size(68, 13)
        Me.lnkBasisFilter.TabIndex = 11
        Me.lnkBasisFilter.TabStop = True
        Me.lnkBasisFilter.Text = "lnkBasisFilter"
        '
        'lblBasisFilter
        '
        Me.lblBasisFilter.AutoSize = True
        Me.lblBasisFilter.Location = New System.Drawing.Point(5, 165)
        Me.lblBasisFilter.Name = "lblBasisFilter"
        Me.lblBasisFilter.Size = New System.Drawing.Size(64, 13)
        Me.lblBasisFilter.TabIndex = 10
        Me.lblBasisFilter.Text = "lblBasisFilter"
        '
        'txtIntervalAdjustment
        '
        Me.txtIntervalAdjustment.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtIntervalAdjustment.Enabled = False
        Me.txtIntervalAdjustment.Location = New System.Drawing.Point(202, 84)
        Me.txtIntervalAdjustment.Name = "txtIntervalAdjustment"
        Me.txtIntervalAdjustment.Size = New System.Drawing.Size(93, 20)
        Me.txtIntervalAdjustment.TabIndex = 7
        Me.txtIntervalAdjustment.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'chkUseDecimation
        '
        Me.chkUseDecimation.AutoSize = True
        Me.chkUseDecimation.Location = New System.Drawing.Point(8, 60)
        Me.chkUseDecimation.Name = "chkUseDecimation"
        Me.chkUseDecimation.Size = New System.Drawing.Size(116, 17)
        Me.chkUseDecimation.TabIndex = 4
        Me.chkUseDecimation.Text = "chkUseDecimation"
        Me.chkUseDecimation.UseVisualStyleBackColor = True
        '
        'chkAdjustInterval
        '
        Me.chkAdjustInterval.AutoSize = True
        Me.chkAdjustInterval.Location = New System.Drawing.Point(8, 86)
        Me.chkAdjustInterval.Name = "chkAdjustInterval"
        Me.chkAdjustInterval.Size = New System.Drawing.Size(108, 17)
        Me.chkAdjustInterval.TabIndex = 6
        Me.chkAdjustInterval.Text = "chkAdjustInterval"
        Me.chkAdjustInterval.UseVisualStyleBackColor = True
        '
        'chkUseUpsampling
        '
        Me.chkUseUpsampling.AutoSize = True
        Me.chkUseUpsampling.Location = New System.Drawing.Point(8, 138)
        Me.chkUseUpsampling.Name = "chkUseUpsampling"
        Me.chkUseUpsampling.Size = New System.Drawing.Size(118, 17)
        Me.chkUseUpsampling.TabIndex = 9
        Me.chkUseUpsampling.Text = "chkUseUpsampling"
        Me.chkUseUpsampling.UseVisualStyleBackColor = True
        '
        'chkUsePadding
        '
        Me.chkUsePadding.AutoSize = True
        Me.chkUsePadding.Location = New System.Drawing.Point(8, 112)
        Me.chkUsePadding.Name = "chkUsePadding"
        Me.chkUsePadding.Size = New System.Drawing.Size(102, 17)
        Me.chkUsePadding.TabIndex = 8
        Me.chkUsePadding.Text = "chkUsePadding"
        Me.chkUsePadding.UseVisualStyleBackColor = True
        '
        'txtDecimation
        '
        Me.txtDecimation.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtDecimation.Enabled = False
        Me.txtDecimation.Location = New System.Drawing.Point(202, 58)
        Me.txtDecimation.Name = "txtDecimation"
        Me.txtDecimation.Size = New System.Drawing.Size(93, 20)
        Me.txtDecimation.TabIndex = 5
        Me.txtDecimation.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'ucProfiles
        '
        Me.ucProfiles.AllowMultipleBasis = False
        Me.ucProfiles.AllowStandalone250Filter = False
        Me.ucProfiles.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ucProfiles.Appearance.BackColor = System.Drawing.Color.White
        Me.ucProfiles.Appearance.Options.UseBackColor = True
        Me.ucProfiles.Location = New System.Drawing.Point(305, 0)
        Me.ucProfiles.LookAndFeel.UseDefaultLookAndFeel = False
        Me.ucProfiles.Name = "ucProfiles"
        Me.ucProfiles.Size = New System.Drawing.Size(304, 400)
        Me.ucProfiles.TabIndex = 1
        '
        'pnlInputs
        '
        Me.pnlInputs.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.pnlInputs.AutoScroll = True
        Me.pnlInputs.BackColor = System.Drawing.SystemColors.Control
        Me.pnlInputs.Controls.Add(Me.ddProfileLocation)
        Me.pnlInputs.Controls.Add(Me.lblProfileLocation)
        Me.pnlInputs.Controls.Add(Me.txtMaxOffset)
        Me.pnlInputs.Controls.Add(Me.txtDecimation)
        Me.pnlInputs.Controls.Add(Me.chkUsePadding)
        Me.pnlInputs.Controls.Add(Me.lblMaxOffset)
        Me.pnlInputs.Controls.Add(Me.chkUseUpsampling)
        Me.pnlInputs.Controls.Add(Me.lnkCompFilter)
        Me.pnlInputs.Controls.Add(Me.chkAdjustInterval)
        Me.pnlInputs.Controls.Add(Me.lblCompFilter)
        Me.pnlInputs.Controls.Add(Me.chkUseDecimation)
        Me.pnlInputs.Controls.Add(Me.lnkBasisFilter)
        Me.pnlInputs.Controls.Add(Me.txtIntervalAdjustment)
        Me.pnlInputs.Controls.Add(Me.lblBasisFilter)
        Me.pnlInputs.Location = New System.Drawing.Point(1, 1)
        Me.pnlInputs.Margin = New System.Windows.Forms.Padding(1)
        Me.pnlInputs.Name = "pnlInputs"
        Me.pnlInputs.Padding = New System.Windows.Forms.Padding(2)
        Me.pnlInputs.Size = New System.Drawing.Size(300, 398)
        Me.pnlInputs.TabIndex = 0
        '
        'ucAPSInputs
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.Color.White
        Me.Controls.Add(Me.pnlInputs)
        Me.Controls.Add(Me.ucProfiles)
        Me.Name = "ucAPSInputs"
        Me.Size = New System.Drawing.Size(609, 400)
        Me.pnlInputs.ResumeLayout(False)
        Me.pnlInputs.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Private WithEvents ucProfiles As ProfileSelector
    Private WithEvents ddProfileLocation As System.Windows.Forms.ComboBox
    Private WithEvents txtMaxOffset As System.Windows.Forms.TextBox
    Private WithEvents lblProfileLocation As System.Windows.Forms.Label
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
    Private WithEvents ttController As System.Windows.Forms.ToolTip
    Private WithEvents pnlInputs As System.Windows.Forms.Panel

End Class
