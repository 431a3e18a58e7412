<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class ucOWLInputs
    Inherits ZaldaTix.WinForms.IContentControl

    'Control overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()>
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
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        lblSiteType = New Label()
        chkUseBridging = New DevExpress.XtraEditors.CheckEdit()
        rgSiteType = New DevExpress.XtraEditors.RadioGroup()
        lnkComparisonFilter = New LinkLabel()
        lblComparisonFilter = New Label()
        chkShowComparison = New DevExpress.XtraEditors.CheckEdit()
        pnlInputs = New Panel()
        ucProfiles = New ProfileSelector()
        DirectCast(chkUseBridging.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        DirectCast(rgSiteType.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        DirectCast(chkShowComparison.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        pnlInputs.SuspendLayout()
        SuspendLayout()
        ' 
        ' lblSiteType
        ' 
        lblSiteType.AutoSize = True
        lblSiteType.Location = New Point(5, 5)
        lblSiteType.Name = "lblSiteType"
        lblSiteType.Size = New Size(52, 13)
        lblSiteType.TabIndex = 0
        lblSiteType.Text = "lblSiteType"
        ' 
        ' chkUseBridging
        ' 
        chkUseBridging.Location = New Point(2, 90)
        chkUseBridging.Name = "chkUseBridging"
        chkUseBridging.Properties.AutoWidth = True
        chkUseBridging.Properties.Caption = "chkUseBridging"
        chkUseBridging.Size = New Size(95, 19)
        chkUseBridging.TabIndex = 2
        ' 
        ' rgSiteType
        ' 
        rgSiteType.Location = New Point(5, 24)
        rgSiteType.Name = "rgSiteType"
        rgSiteType.Properties.Items.AddRange(New DevExpress.XtraEditors.Controls.RadioGroupItem() {New DevExpress.XtraEditors.Controls.RadioGroupItem(), New DevExpress.XtraEditors.Controls.RadioGroupItem()})
        rgSiteType.Size = New Size(175, 60)
        rgSiteType.TabIndex = 1
        ' 
        ' lnkComparisonFilter
        ' 
        lnkComparisonFilter.AutoSize = True
        lnkComparisonFilter.Location = New Point(5, 156)
        lnkComparisonFilter.Name = "lnkComparisonFilter"
        lnkComparisonFilter.Size = New Size(98, 13)
        lnkComparisonFilter.TabIndex = 5
        lnkComparisonFilter.TabStop = True
        lnkComparisonFilter.Text = "lnkComparisonFilter"
        ' 
        ' lblComparisonFilter
        ' 
        lblComparisonFilter.AutoSize = True
        lblComparisonFilter.Location = New Point(5, 140)
        lblComparisonFilter.Name = "lblComparisonFilter"
        lblComparisonFilter.Size = New Size(90, 13)
        lblComparisonFilter.TabIndex = 4
        lblComparisonFilter.Text = "lblComparisonFilter"
        ' 
        ' chkShowComparison
        ' 
        chkShowComparison.Location = New Point(2, 115)
        chkShowComparison.Name = "chkShowComparison"
        chkShowComparison.Properties.AutoWidth = True
        chkShowComparison.Properties.Caption = "chkShowComparison"
        chkShowComparison.Size = New Size(121, 19)
        chkShowComparison.TabIndex = 3
        ' 
        ' pnlInputs
        ' 
        pnlInputs.Anchor = AnchorStyles.Top Or AnchorStyles.Bottom Or AnchorStyles.Left
        pnlInputs.AutoScroll = True
        pnlInputs.BackColor = SystemColors.Control
        pnlInputs.Controls.Add(lblSiteType)
        pnlInputs.Controls.Add(chkUseBridging)
        pnlInputs.Controls.Add(chkShowComparison)
        pnlInputs.Controls.Add(rgSiteType)
        pnlInputs.Controls.Add(lblComparisonFilter)
        pnlInputs.Controls.Add(lnkComparisonFilter)
        pnlInputs.Location = New Point(1, 1)
        pnlInputs.Margin = New Padding(1)
        pnlInputs.Name = "pnlInputs"
        pnlInputs.Padding = New Padding(2)
        pnlInputs.Size = New Size(300, 389)
        pnlInputs.TabIndex = 2
        ' 
        ' ucProfiles
        ' 
        ucProfiles.AllowMultipleBasis = False
        ucProfiles.AllowStandalone250Filter = False
        ucProfiles.Anchor = AnchorStyles.Top Or AnchorStyles.Bottom Or AnchorStyles.Left Or AnchorStyles.Right
        ucProfiles.Appearance.BackColor = Color.White
        ucProfiles.Appearance.Options.UseBackColor = True
        ucProfiles.Location = New Point(305, 0)
        ucProfiles.LookAndFeel.UseDefaultLookAndFeel = False
        ucProfiles.Name = "ucProfiles"
        ucProfiles.Size = New Size(421, 391)
        ucProfiles.TabIndex = 1
        ' 
        ' ucOWLInputs
        ' 
        AutoScaleDimensions = New SizeF(6F, 13F)
        AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        BackColor = Color.White
        Controls.Add(pnlInputs)
        Controls.Add(ucProfiles)
        Name = "ucOWLInputs"
        Size = New Size(728, 391)
        DirectCast(chkUseBridging.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        DirectCast(rgSiteType.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        DirectCast(chkShowComparison.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        pnlInputs.ResumeLayout(False)
        pnlInputs.PerformLayout()
        ResumeLayout(False)
    End Sub

    Private WithEvents ucProfiles As ProfileSelector
    Private WithEvents lnkComparisonFilter As LinkLabel
    Private WithEvents chkUseBridging As DevExpress.XtraEditors.CheckEdit
    Private WithEvents chkShowComparison As DevExpress.XtraEditors.CheckEdit
    Private WithEvents lblComparisonFilter As Label
    Private WithEvents rgSiteType As DevExpress.XtraEditors.RadioGroup
    Private WithEvents lblSiteType As Label
    Private WithEvents pnlInputs As Panel
End Class
