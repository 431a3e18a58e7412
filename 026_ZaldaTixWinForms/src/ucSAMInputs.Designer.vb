Namespace ZaldaTix.WinForms
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ucSAMInputs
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
        Me.ddRQIndex = New LORDATIX.UI.Win.DXComboBox3()
        Me.ddComparisonType = New LORDATIX.UI.Win.DXComboBox3()
        Me.txtStraightedgeLength = New LORDATIX.UI.Win.DxNumericTextBox()
        Me.grdRideQuality = New LORDATIX.UI.Win.DXGridEx()
        Me.grdRideQualityView = New DevExpress.XtraGrid.Views.Grid.GridView()
        Me.colAnalysis = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colBaselength = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.txtRQBaselength = New LORDATIX.UI.Win.RepositoryItemDxNumericTextBox()
        Me.colThreshold = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.txtRQThreshold = New LORDATIX.UI.Win.RepositoryItemDxNumericTextBox()
        Me.colHistogram = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.lnkRQHistogram = New DevExpress.XtraEditors.Repository.RepositoryItemHyperLinkEdit()
        Me.ucProfiles = New ZaldaTix.WinForms.ProfileSelector()
        Me.pnlInputs = New DevExpress.XtraEditors.PanelControl()
        Me.chkExcludeLeaveOuts = New DevExpress.XtraEditors.CheckEdit()
        Me.grpRideQuality = New DevExpress.XtraEditors.GroupControl()
        Me.lblRQIndex = New DevExpress.XtraEditors.LabelControl()
        Me.grpComparison = New DevExpress.XtraEditors.GroupControl()
        Me.lblComparisonFilter = New DevExpress.XtraEditors.LabelControl()
        Me.lnkComparisonFilter = New DevExpress.XtraEditors.HyperLinkEdit()
        Me.lblStraightedgeLength = New DevExpress.XtraEditors.LabelControl()
        Me.lblComparisonType = New DevExpress.XtraEditors.LabelControl()
        CType(Me.ddRQIndex.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ddComparisonType.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtStraightedgeLength.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.grdRideQuality, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.grdRideQualityView, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtRQBaselength, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtRQThreshold, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.lnkRQHistogram, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.pnlInputs, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.pnlInputs.SuspendLayout()
        CType(Me.chkExcludeLeaveOuts.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.grpRideQuality, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.grpRideQuality.SuspendLayout()
        CType(Me.grpComparison, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.grpComparison.SuspendLayout()
        CType(Me.lnkComparisonFilter.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'ddRQIndex
        '
        Me.ddRQIndex.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ddRQIndex.Location = New System.Drawing.Point(215, 25)
        Me.ddRQIndex.Name = "ddRQIndex"
        Me.ddRQIndex.Properties.AccessibleRole = System.Windows.Forms.AccessibleRole.DropList
        Me.ddRQIndex.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.ddRQIndex.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.DisableTextEditor
        Me.ddRQIndex.Size = New System.Drawing.Size(131, 20)
        Me.ddRQIndex.TabIndex = 1
        '
        'ddComparisonType
        '
        Me.ddComparisonType.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ddComparisonType.Location = New System.Drawing.Point(145, 25)
        Me.ddComparisonType.Name = "ddComparisonType"
        Me.ddComparisonType.Properties.AccessibleRole = System.Windows.Forms.AccessibleRole.DropList
        Me.ddComparisonType.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.ddComparisonType.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.DisableTextEditor
        Me.ddComparisonType.Size = New System.Drawing.Size(201, 20)
        Me.ddComparisonType.TabIndex = 1
        '
        'txtStraightedgeLength
        '
        Me.txtStraightedgeLength.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtStraightedgeLength.CausesValidation = False
        Me.txtStraightedgeLength.EnterMoveNextControl = True
        Me.txtStraightedgeLength.Location = New System.Drawing.Point(215, 51)
        Me.txtStraightedgeLength.Name = "txtStraightedgeLength"
        Me.txtStraightedgeLength.Properties.AllowNullInput = DevExpress.Utils.DefaultBoolean.[False]
        Me.txtStraightedgeLength.Properties.Appearance.Options.UseTextOptions = True
        Me.txtStraightedgeLength.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Far
        Me.txtStraightedgeLength.Properties.Mask.AutoComplete = DevExpress.XtraEditors.Mask.AutoCompleteType.None
        Me.txtStraightedgeLength.Properties.Mask.MaskType = DevExpress.XtraEditors.Mask.MaskType.Numeric
        Me.txtStraightedgeLength.Properties.Mask.ShowPlaceHolders = False
        Me.txtStraightedgeLength.Properties.Mask.UseMaskAsDisplayFormat = True
        Me.txtStraightedgeLength.Size = New System.Drawing.Size(131, 20)
        Me.txtStraightedgeLength.TabIndex = 3
        '
        'grdRideQuality
        '
        Me.grdRideQuality.AllowCopy = True
        Me.grdRideQuality.AllowPaste = False
        Me.grdRideQuality.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.grdRideQuality.Location = New System.Drawing.Point(2, 48)
        Me.grdRideQuality.MainView = Me.grdRideQualityView
        Me.grdRideQuality.Margin = New System.Windows.Forms.Padding(0)
        Me.grdRideQuality.Name = "grdRideQuality"
        Me.grdRideQuality.RepositoryItems.AddRange(New DevExpress.XtraEditors.Repository.RepositoryItem() {Me.txtRQBaselength, Me.lnkRQHistogram, Me.txtRQThreshold})
        Me.grdRideQuality.Size = New System.Drawing.Size(347, 107)
        Me.grdRideQuality.TabIndex = 2
        Me.grdRideQuality.ViewCollection.AddRange(New DevExpress.XtraGrid.Views.Base.BaseView() {Me.grdRideQualityView})
        '
        'grdRideQualityView
        '
        Me.grdRideQualityView.Appearance.HeaderPanel.Options.UseTextOptions = True
        Me.grdRideQualityView.Appearance.HeaderPanel.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Top
        Me.grdRideQualityView.Appearance.HeaderPanel.TextOptions.WordWrap = DevExpress.Utils.WordWrap.Wrap
        Me.grdRideQualityView.BorderStyle = DevExpress.XtraEditors.Controls.BorderStyles.NoBorder
        Me.grdRideQualityView.Columns.AddRange(New DevExpress.XtraGrid.Columns.GridColumn() {Me.colAnalysis, Me.colBaselength, Me.colThreshold, Me.colHistogram})
        Me.grdRideQualityView.GridControl = Me.grdRideQuality
        Me.grdRideQualityView.Name = "grdRideQualityView"
        Me.grdRideQualityView.OptionsCustomization.AllowColumnMoving = False
        Me.grdRideQualityView.OptionsCustomization.AllowFilter = False
        Me.grdRideQualityView.OptionsCustomization.AllowGroup = False
        Me.grdRideQualityView.OptionsCustomization.AllowSort = False
        Me.grdRideQualityView.OptionsFind.AllowFindPanel = False
        Me.grdRideQualityView.OptionsMenu.EnableColumnMenu = False
        Me.grdRideQualityView.OptionsNavigation.UseTabKey = False
        Me.grdRideQualityView.OptionsSelection.EnableAppearanceFocusedRow = False
        Me.grdRideQualityView.OptionsView.AllowHtmlDrawHeaders = True
        Me.grdRideQualityView.OptionsView.ShowGroupPanel = False
        Me.grdRideQualityView.OptionsView.ShowIndicator = False
        '
        'colAnalysis
        '
        Me.colAnalysis.Caption = "colAnalysis"
        Me.colAnalysis.FieldName = "Analysis"
        Me.colAnalysis.Name = "colAnalysis"
        Me.colAnalysis.OptionsColumn.AllowEdit = False
        Me.colAnalysis.OptionsColumn.ReadOnly = True
        Me.colAnalysis.Visible = True
        Me.colAnalysis.VisibleIndex = 0
        Me.colAnalysis.Width = 67
        '
        'colBaselength
        '
        Me.colBaselength.AppearanceCell.Options.UseTextOptions = True
        Me.colBaselength.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Far
        Me.colBaselength.Caption = "colBaselength"
        Me.colBaselength.ColumnEdit = Me.txtRQBaselength
        Me.colBaselength.FieldName = "Baselength"
        Me.colBaselength.Name = "colBaselength"
        Me.colBaselength.Visible = True
        Me.colBaselength.VisibleIndex = 1
        '
        'txtRQBaselength
        '
        Me.txtRQBaselength.AllowNullInput = DevExpress.Utils.DefaultBoolean.[False]
        Me.txtRQBaselength.AutoHeight = False
        Me.txtRQBaselength.Mask.AutoComplete = DevExpress.XtraEditors.Mask.AutoCompleteType.None
        Me.txtRQBaselength.Mask.MaskType = DevExpress.XtraEditors.Mask.MaskType.Numeric
        Me.txtRQBaselength.Mask.ShowPlaceHolders = False
        Me.txtRQBaselength.Mask.UseMaskAsDisplayFormat = True
        Me.txtRQBaselength.Name = "txtRQBaselength"
        '
        'colThreshold
        '
        Me.colThreshold.AppearanceCell.Options.UseTextOptions = True
        Me.colThreshold.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Far
        Me.colThreshold.Caption = "colThreshold"
        Me.colThreshold.ColumnEdit = Me.txtRQThreshold
        Me.colThreshold.FieldName = "RQ Index"
        Me.colThreshold.Name = "colThreshold"
        Me.colThreshold.Visible = True
        Me.colThreshold.VisibleIndex = 2
        '
        'txtRQThreshold
        '
        Me.txtRQThreshold.AllowNullInput = DevExpress.Utils.DefaultBoolean.[False]
        Me.txtRQThreshold.AutoHeight = False
        Me.txtRQThreshold.Mask.AutoComplete = DevExpress.XtraEditors.Mask.AutoCompleteType.None
        Me.txtRQThreshold.Mask.MaskType = DevExpress.XtraEditors.Mask.MaskType.Numeric
        Me.txtRQThreshold.Mask.ShowPlaceHolders = False
        Me.txtRQThreshold.Mask.UseMaskAsDisplayFormat = True
        Me.txtRQThreshold.Name = "txtRQThreshold"
        '
        'colHistogram
        '
        Me.colHistogram.Caption = "colHistogram"
        Me.colHistogram.FieldName = "Hist"
        Me.colHistogram.Name = "colHistogram"
        Me.colHistogram.Visible = True
        Me.colHistogram.VisibleIndex = 3
        '
        'lnkRQHistogram
        '
        Me.lnkRQHistogram.AccessibleRole = System.Windows.Forms.AccessibleRole.Link
        Me.lnkRQHistogram.Appearance.ForeColor = System.Drawing.Color.Blue
        Me.lnkRQHistogram.Appearance.Options.UseForeColor = True
        Me.lnkRQHistogram.AutoHeight = False
        Me.lnkRQHistogram.Name = "lnkRQHistogram"
        Me.lnkRQHistogram.SingleClick = True
        Me.lnkRQHistogram.StartKey = New DevExpress.Utils.KeyShortcut(System.Windows.Forms.Keys.None)
        '
        'ucProfiles
        '
        Me.ucProfiles.AllowMultipleSelection = False
        Me.ucProfiles.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ucProfiles.Appearance.BackColor = System.Drawing.Color.White
        Me.ucProfiles.Appearance.Options.UseBackColor = True
        Me.ucProfiles.Location = New System.Drawing.Point(352, 0)
        Me.ucProfiles.LookAndFeel.UseDefaultLookAndFeel = False
        Me.ucProfiles.Name = "ucProfiles"
        Me.ucProfiles.Size = New System.Drawing.Size(231, 551)
        Me.ucProfiles.TabIndex = 3
        '
        'pnlInputs
        '
        Me.pnlInputs.Controls.Add(Me.chkExcludeLeaveOuts)
        Me.pnlInputs.Location = New System.Drawing.Point(335, 183)
        Me.pnlInputs.Name = "pnlInputs"
        Me.pnlInputs.Size = New System.Drawing.Size(300, 31)
        Me.pnlInputs.TabIndex = 0
        Me.pnlInputs.Visible = False
        '
        'chkExcludeLeaveOuts
        '
        Me.chkExcludeLeaveOuts.Location = New System.Drawing.Point(5, 5)
        Me.chkExcludeLeaveOuts.Name = "chkExcludeLeaveOuts"
        Me.chkExcludeLeaveOuts.Properties.Caption = "chkExcludeLeaveOuts"
        Me.chkExcludeLeaveOuts.Size = New System.Drawing.Size(326, 19)
        Me.chkExcludeLeaveOuts.TabIndex = 0
        '
        'grpRideQuality
        '
        Me.grpRideQuality.Controls.Add(Me.lblRQIndex)
        Me.grpRideQuality.Controls.Add(Me.ddRQIndex)
        Me.grpRideQuality.Controls.Add(Me.grdRideQuality)
        Me.grpRideQuality.Location = New System.Drawing.Point(0, 0)
        Me.grpRideQuality.Name = "grpRideQuality"
        Me.grpRideQuality.Size = New System.Drawing.Size(350, 158)
        Me.grpRideQuality.TabIndex = 1
        Me.grpRideQuality.Text = "grpRideQuality"
        '
        'lblRQIndex
        '
        Me.lblRQIndex.Location = New System.Drawing.Point(7, 28)
        Me.lblRQIndex.Name = "lblRQIndex"
        Me.lblRQIndex.Size = New System.Drawing.Size(53, 13)
        Me.lblRQIndex.TabIndex = 0
        Me.lblRQIndex.Text = "lblRQIndex"
        '
        'grpComparison
        '
        Me.grpComparison.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.grpComparison.Controls.Add(Me.lblComparisonFilter)
        Me.grpComparison.Controls.Add(Me.lnkComparisonFilter)
        Me.grpComparison.Controls.Add(Me.lblStraightedgeLength)
        Me.grpComparison.Controls.Add(Me.lblComparisonType)
        Me.grpComparison.Controls.Add(Me.ddComparisonType)
        Me.grpComparison.Controls.Add(Me.txtStraightedgeLength)
        Me.grpComparison.Location = New System.Drawing.Point(0, 159)
        Me.grpComparison.Name = "grpComparison"
        Me.grpComparison.Size = New System.Drawing.Size(350, 392)
        Me.grpComparison.TabIndex = 2
        Me.grpComparison.Text = "grpComparison"
        '
        'lblComparisonFilter
        '
        Me.lblComparisonFilter.Location = New System.Drawing.Point(7, 81)
        Me.lblComparisonFilter.Name = "lblComparisonFilter"
        Me.lblComparisonFilter.Size = New System.Drawing.Size(90, 13)
        Me.lblComparisonFilter.TabIndex = 4
        Me.lblComparisonFilter.Text = "lblComparisonFilter"
        '
        'lnkComparisonFilter
        '
        Me.lnkComparisonFilter.EditValue = "lnkComparisonFilter"
        Me.lnkComparisonFilter.Location = New System.Drawing.Point(123, 79)
        Me.lnkComparisonFilter.Name = "lnkComparisonFilter"
        Me.lnkComparisonFilter.Properties.Appearance.BackColor = System.Drawing.Color.Transparent
        Me.lnkComparisonFilter.Properties.Appearance.Options.UseBackColor = True
        Me.lnkComparisonFilter.Properties.Appearance.Options.UseTextOptions = True
        Me.lnkComparisonFilter.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Far
        Me.lnkComparisonFilter.Properties.Appearance.TextOptions.Trimming = DevExpress.Utils.Trimming.None
        Me.lnkComparisonFilter.Properties.BorderStyle = DevExpress.XtraEditors.Controls.BorderStyles.NoBorder
        Me.lnkComparisonFilter.Properties.LinkColor = System.Drawing.Color.Blue
        Me.lnkComparisonFilter.Properties.LookAndFeel.UseDefaultLookAndFeel = False
        Me.lnkComparisonFilter.Properties.StartLinkOnClickingEmptySpace = False
        Me.lnkComparisonFilter.Size = New System.Drawing.Size(223, 18)
        Me.lnkComparisonFilter.TabIndex = 8
        '
        'lblStraightedgeLength
        '
        Me.lblStraightedgeLength.Location = New System.Drawing.Point(7, 54)
        Me.lblStraightedgeLength.Name = "lblStraightedgeLength"
        Me.lblStraightedgeLength.Size = New System.Drawing.Size(105, 13)
        Me.lblStraightedgeLength.TabIndex = 2
        Me.lblStraightedgeLength.Text = "lblStraightedgeLength"
        '
        'lblComparisonType
        '
        Me.lblComparisonType.Location = New System.Drawing.Point(7, 28)
        Me.lblComparisonType.Name = "lblComparisonType"
        Me.lblComparisonType.Size = New System.Drawing.Size(90, 13)
        Me.lblComparisonType.TabIndex = 0
        Me.lblComparisonType.Text = "lblComparisonType"
        '
        'ucSAMInputs
        '
        Me.Appearance.BackColor = System.Drawing.Color.White
        Me.Appearance.Options.UseBackColor = True
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.grpComparison)
        Me.Controls.Add(Me.grpRideQuality)
        Me.Controls.Add(Me.pnlInputs)
        Me.Controls.Add(Me.ucProfiles)
        Me.LookAndFeel.UseDefaultLookAndFeel = False
        Me.Name = "ucSAMInputs"
        Me.Size = New System.Drawing.Size(583, 551)
        CType(Me.ddRQIndex.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ddComparisonType.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtStraightedgeLength.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.grdRideQuality, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.grdRideQualityView, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtRQBaselength, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtRQThreshold, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.lnkRQHistogram, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.pnlInputs, System.ComponentModel.ISupportInitialize).EndInit()
        Me.pnlInputs.ResumeLayout(False)
        CType(Me.chkExcludeLeaveOuts.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.grpRideQuality, System.ComponentModel.ISupportInitialize).EndInit()
        Me.grpRideQuality.ResumeLayout(False)
        Me.grpRideQuality.PerformLayout()
        CType(Me.grpComparison, System.ComponentModel.ISupportInitialize).EndInit()
        Me.grpComparison.ResumeLayout(False)
        Me.grpComparison.PerformLayout()
        CType(Me.lnkComparisonFilter.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Private WithEvents grdRideQuality As LORDATIX.UI.Win.DXGridEx
    Private WithEvents grdRideQualityView As DevExpress.XtraGrid.Views.Grid.GridView
    Private WithEvents txtStraightedgeLength As LORDATIX.UI.Win.DxNumericTextBox
    Private WithEvents colAnalysis As DevExpress.XtraGrid.Columns.GridColumn
    Private WithEvents colBaselength As DevExpress.XtraGrid.Columns.GridColumn
    Private WithEvents colThreshold As DevExpress.XtraGrid.Columns.GridColumn
    Private WithEvents colHistogram As DevExpress.XtraGrid.Columns.GridColumn
    Private WithEvents ddComparisonType As LORDATIX.UI.Win.DXComboBox3
    Private WithEvents ddRQIndex As LORDATIX.UI.Win.DXComboBox3
    Private WithEvents txtRQBaselength As LORDATIX.UI.Win.RepositoryItemDxNumericTextBox
    Private WithEvents ucProfiles As ZaldaTix.WinForms.ProfileSelector
    Private WithEvents lnkRQHistogram As DevExpress.XtraEditors.Repository.RepositoryItemHyperLinkEdit
    Private WithEvents chkExcludeLeaveOuts As DevExpress.XtraEditors.CheckEdit
    Private WithEvents pnlInputs As DevExpress.XtraEditors.PanelControl
    Private WithEvents grpRideQuality As DevExpress.XtraEditors.GroupControl
    Private WithEvents lblRQIndex As DevExpress.XtraEditors.LabelControl
    Private WithEvents lblComparisonFilter As DevExpress.XtraEditors.LabelControl
    Private WithEvents lblStraightedgeLength As DevExpress.XtraEditors.LabelControl
    Private WithEvents lblComparisonType As DevExpress.XtraEditors.LabelControl
    Private WithEvents lnkComparisonFilter As DevExpress.XtraEditors.HyperLinkEdit
    Private WithEvents grpComparison As DevExpress.XtraEditors.GroupControl
    Private WithEvents txtRQThreshold As LORDATIX.UI.Win.RepositoryItemDxNumericTextBox

End Class
End Namespace
