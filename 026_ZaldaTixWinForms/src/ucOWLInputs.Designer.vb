Namespace ZaldaTix.WinForms
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ucOWLInputs
    Inherits ZaldaTix.WinForms.IContentControl

    'Form overrides dispose to clean up the component list.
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
        Me.lblSiteType = New DevExpress.XtraEditors.LabelControl()
        Me.chkUseBridging = New DevExpress.XtraEditors.CheckEdit()
        Me.rgSiteType = New DevExpress.XtraEditors.RadioGroup()
        Me.txtShrouding = New DevExpress.XtraEditors.TextEdit()
        Me.lblShrouding = New DevExpress.XtraEditors.LabelControl()
        Me.lnkComparisonFilter = New System.Windows.Forms.LinkLabel()
        Me.lblComparisonFilter = New DevExpress.XtraEditors.LabelControl()
        Me.chkShowComparison = New DevExpress.XtraEditors.CheckEdit()
        Me.ucProfiles = New ZaldaTix.WinForms.ProfileSelector()
        Dim PanelControl1 As DevExpress.XtraEditors.PanelControl = New DevExpress.XtraEditors.PanelControl()
        CType(PanelControl1, System.ComponentModel.ISupportInitialize).BeginInit()
        PanelControl1.SuspendLayout()
        CType(Me.chkUseBridging.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.rgSiteType.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtShrouding.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.chkShowComparison.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'PanelControl1
        '
        PanelControl1.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        PanelControl1.Controls.Add(Me.lblSiteType)
        PanelControl1.Controls.Add(Me.chkUseBridging)
        PanelControl1.Controls.Add(Me.rgSiteType)
        PanelControl1.Controls.Add(Me.txtShrouding)
        PanelControl1.Controls.Add(Me.lblShrouding)
        PanelControl1.Controls.Add(Me.lnkComparisonFilter)
        PanelControl1.Controls.Add(Me.lblComparisonFilter)
        PanelControl1.Controls.Add(Me.chkShowComparison)
        PanelControl1.Location = New System.Drawing.Point(0, 0)
        PanelControl1.Name = "PanelControl1"
        PanelControl1.Size = New System.Drawing.Size(242, 294)
        PanelControl1.TabIndex = 0
        '
        'lblSiteType
        '
        Me.lblSiteType.Location = New System.Drawing.Point(5, 5)
        Me.lblSiteType.Name = "lblSiteType"
        Me.lblSiteType.Size = New System.Drawing.Size(52, 13)
        Me.lblSiteType.TabIndex = 0
        Me.lblSiteType.Text = "Site type"
        '
        'chkUseBridging
        '
        Me.chkUseBridging.Location = New System.Drawing.Point(5, 90)
        Me.chkUseBridging.Name = "chkUseBridging"
        Me.chkUseBridging.Properties.Caption = "Use bridging data"
        Me.chkUseBridging.Size = New System.Drawing.Size(212, 19)
        Me.chkUseBridging.TabIndex = 2
        '
        'rgSiteType
        '
        Me.rgSiteType.Location = New System.Drawing.Point(3, 24)
        Me.rgSiteType.Name = "rgSiteType"
        Me.rgSiteType.Properties.Appearance.BackColor = System.Drawing.Color.White
        Me.rgSiteType.Properties.Appearance.Options.UseBackColor = True
        Me.rgSiteType.Properties.Items.AddRange(New DevExpress.XtraEditors.Controls.RadioGroupItem() {New DevExpress.XtraEditors.Controls.RadioGroupItem(), New DevExpress.XtraEditors.Controls.RadioGroupItem()})
        Me.rgSiteType.Size = New System.Drawing.Size(232, 60)
        Me.rgSiteType.TabIndex = 1
        '
        'txtShrouding
        '
        Me.txtShrouding.Location = New System.Drawing.Point(147, 176)
        Me.txtShrouding.Name = "txtShrouding"
        Me.txtShrouding.Properties.Appearance.Options.UseTextOptions = True
        Me.txtShrouding.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Far
        Me.txtShrouding.Properties.Mask.MaskType = DevExpress.XtraEditors.Mask.MaskType.Numeric
        Me.txtShrouding.Properties.Mask.UseMaskAsDisplayFormat = True
        Me.txtShrouding.Size = New System.Drawing.Size(88, 20)
        Me.txtShrouding.TabIndex = 7
        Me.txtShrouding.Visible = False
        '
        'lblShrouding
        '
        Me.lblShrouding.Location = New System.Drawing.Point(8, 179)
        Me.lblShrouding.Name = "lblShrouding"
        Me.lblShrouding.Size = New System.Drawing.Size(58, 13)
        Me.lblShrouding.TabIndex = 6
        Me.lblShrouding.Text = "Shrouding"
        Me.lblShrouding.Visible = False
        '
        'lnkComparisonFilter
        '
        Me.lnkComparisonFilter.Location = New System.Drawing.Point(5, 156)
        Me.lnkComparisonFilter.Name = "lnkComparisonFilter"
        Me.lnkComparisonFilter.Size = New System.Drawing.Size(230, 20)
        Me.lnkComparisonFilter.TabIndex = 5
        Me.lnkComparisonFilter.TabStop = True
        Me.lnkComparisonFilter.Text = "Comparison Filter"
        '
        'lblComparisonFilter
        '
        Me.lblComparisonFilter.Location = New System.Drawing.Point(7, 140)
        Me.lblComparisonFilter.Name = "lblComparisonFilter"
        Me.lblComparisonFilter.Size = New System.Drawing.Size(90, 13)
        Me.lblComparisonFilter.TabIndex = 4
        Me.lblComparisonFilter.Text = "Comparison Filter"
        '
        'chkShowComparison
        '
        Me.chkShowComparison.Location = New System.Drawing.Point(5, 115)
        Me.chkShowComparison.Name = "chkShowComparison"
        Me.chkShowComparison.Properties.Caption = "Show comparison profiles"
        Me.chkShowComparison.Size = New System.Drawing.Size(212, 19)
        Me.chkShowComparison.TabIndex = 3
        '
        'ucProfiles
        '
        Me.ucProfiles.AllowMultipleSelection = False
        Me.ucProfiles.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ucProfiles.Appearance.BackColor = System.Drawing.Color.White
        Me.ucProfiles.Appearance.Options.UseBackColor = True
        Me.ucProfiles.Location = New System.Drawing.Point(244, 0)
        Me.ucProfiles.LookAndFeel.UseDefaultLookAndFeel = False
        Me.ucProfiles.Name = "ucProfiles"
        Me.ucProfiles.Size = New System.Drawing.Size(291, 294)
        Me.ucProfiles.TabIndex = 1
        '
        'ucOWLInputs
        '
        Me.Appearance.BackColor = System.Drawing.Color.White
        Me.Appearance.Options.UseBackColor = True
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(PanelControl1)
        Me.Controls.Add(Me.ucProfiles)
        Me.LookAndFeel.UseDefaultLookAndFeel = False
        Me.Name = "ucOWLInputs"
        Me.Size = New System.Drawing.Size(535, 294)
        CType(PanelControl1, System.ComponentModel.ISupportInitialize).EndInit()
        PanelControl1.ResumeLayout(False)
        PanelControl1.PerformLayout()
        CType(Me.chkUseBridging.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.rgSiteType.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtShrouding.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.chkShowComparison.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Private WithEvents txtShrouding As DevExpress.XtraEditors.TextEdit
    Private WithEvents ucProfiles As ZaldaTix.WinForms.ProfileSelector
    Private WithEvents lnkComparisonFilter As System.Windows.Forms.LinkLabel
    Private WithEvents chkUseBridging As DevExpress.XtraEditors.CheckEdit
    Private WithEvents chkShowComparison As DevExpress.XtraEditors.CheckEdit
    Private WithEvents lblComparisonFilter As DevExpress.XtraEditors.LabelControl
    Private WithEvents lblShrouding As DevExpress.XtraEditors.LabelControl
    Private WithEvents rgSiteType As DevExpress.XtraEditors.RadioGroup
    Private WithEvents lblSiteType As DevExpress.XtraEditors.LabelControl
End Class
End Namespace
