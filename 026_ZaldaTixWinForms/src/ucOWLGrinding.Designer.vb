Namespace ZaldaTix.WinForms
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Friend NotInheritable Class ucOWLGrinding
    Inherits IContentControl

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
        Me.lblTotalGround = New DevExpress.XtraEditors.LabelControl()
        Me.grpGrinder = New DevExpress.XtraEditors.GroupControl()
        Me.lblGrinderType = New DevExpress.XtraEditors.LabelControl()
        Me.lblGrinderWavelengthCutoff = New DevExpress.XtraEditors.LabelControl()
        Me.txtWheelbase = New LORDATIX.UI.Win.DxNumericTextBox()
        Me.lblTandemSpread = New DevExpress.XtraEditors.LabelControl()
        Me.txtMaxGrindingDepth = New LORDATIX.UI.Win.DxNumericTextBox()
        Me.lblWheelbase = New DevExpress.XtraEditors.LabelControl()
        Me.txtTandemSpread = New LORDATIX.UI.Win.DxNumericTextBox()
        Me.lblHeadPosition = New DevExpress.XtraEditors.LabelControl()
        Me.txtHeadPosition = New LORDATIX.UI.Win.DxNumericTextBox()
        Me.lblMaxGrindingDepth = New DevExpress.XtraEditors.LabelControl()
        Me.txtGrinderWavelengthCutoff = New LORDATIX.UI.Win.DxNumericTextBox()
        Me.ddGrinderType = New LORDATIX.UI.Win.DXComboBox3()
        Me.grdLocations = New LORDATIX.UI.Win.DXGridEx()
        Me.gvLocations = New DevExpress.XtraGrid.Views.Grid.GridView()
        Me.ddDirection = New DevExpress.XtraEditors.Repository.RepositoryItemComboBox()
        Me.chkEnabled = New DevExpress.XtraEditors.Repository.RepositoryItemCheckEdit()
        Me.txtHeadHeight = New LORDATIX.UI.Win.RepositoryItemDxNumericTextBox()
        Me.txtTotalGround = New DevExpress.XtraEditors.TextEdit()
        Me.chartLocations = New ucChart()
        CType(Me.grpGrinder, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.grpGrinder.SuspendLayout()
        CType(Me.txtWheelbase.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtMaxGrindingDepth.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtTandemSpread.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtHeadPosition.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtGrinderWavelengthCutoff.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ddGrinderType.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.grdLocations, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.gvLocations, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ddDirection, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.chkEnabled, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtHeadHeight, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtTotalGround.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'lblTotalGround
        '
        Me.lblTotalGround.Location = New System.Drawing.Point(279, 158)
        Me.lblTotalGround.Name = "lblTotalGround"
        Me.lblTotalGround.Size = New System.Drawing.Size(69, 13)
        Me.lblTotalGround.TabIndex = 2
        Me.lblTotalGround.Text = "Total Ground:"
        '
        'grpGrinder
        '
        Me.grpGrinder.Controls.Add(Me.lblGrinderType)
        Me.grpGrinder.Controls.Add(Me.lblGrinderWavelengthCutoff)
        Me.grpGrinder.Controls.Add(Me.txtWheelbase)
        Me.grpGrinder.Controls.Add(Me.lblTandemSpread)
        Me.grpGrinder.Controls.Add(Me.txtMaxGrindingDepth)
        Me.grpGrinder.Controls.Add(Me.lblWheelbase)
        Me.grpGrinder.Controls.Add(Me.txtTandemSpread)
        Me.grpGrinder.Controls.Add(Me.lblHeadPosition)
        Me.grpGrinder.Controls.Add(Me.txtHeadPosition)
        Me.grpGrinder.Controls.Add(Me.lblMaxGrindingDepth)
        Me.grpGrinder.Controls.Add(Me.txtGrinderWavelengthCutoff)
        Me.grpGrinder.Controls.Add(Me.ddGrinderType)
        Me.grpGrinder.Location = New System.Drawing.Point(0, 0)
        Me.grpGrinder.Name = "grpGrinder"
        Me.grpGrinder.Size = New System.Drawing.Size(275, 181)
        Me.grpGrinder.TabIndex = 0
        Me.grpGrinder.Text = "Grinder"
        '
        'lblGrinderType
        '
        Me.lblGrinderType.Location = New System.Drawing.Point(8, 28)
        Me.lblGrinderType.Name = "lblGrinderType"
        Me.lblGrinderType.Size = New System.Drawing.Size(69, 13)
        Me.lblGrinderType.TabIndex = 0
        Me.lblGrinderType.Text = "Grinder Type:"
        '
        'lblGrinderWavelengthCutoff
        '
        Me.lblGrinderWavelengthCutoff.Location = New System.Drawing.Point(8, 158)
        Me.lblGrinderWavelengthCutoff.Name = "lblGrinderWavelengthCutoff"
        Me.lblGrinderWavelengthCutoff.Size = New System.Drawing.Size(135, 13)
        Me.lblGrinderWavelengthCutoff.TabIndex = 10
        Me.lblGrinderWavelengthCutoff.Text = "Short Wavelength Cut-Off:"
        '
        'txtWheelbase
        '
        Me.txtWheelbase.CausesValidation = False
        Me.txtWheelbase.Location = New System.Drawing.Point(190, 103)
        Me.txtWheelbase.Name = "txtWheelbase"
        Me.txtWheelbase.Properties.AllowNullInput = DevExpress.Utils.DefaultBoolean.[False]
        Me.txtWheelbase.Properties.Appearance.Options.UseTextOptions = True
        Me.txtWheelbase.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Far
        Me.txtWheelbase.Properties.Mask.AutoComplete = DevExpress.XtraEditors.Mask.AutoCompleteType.None
        Me.txtWheelbase.Properties.Mask.MaskType = DevExpress.XtraEditors.Mask.MaskType.RegEx
        Me.txtWheelbase.Properties.Mask.ShowPlaceHolders = False
        Me.txtWheelbase.Properties.Mask.UseMaskAsDisplayFormat = True
        Me.txtWheelbase.Size = New System.Drawing.Size(80, 20)
        Me.txtWheelbase.TabIndex = 7
        '
        'lblTandemSpread
        '
        Me.lblTandemSpread.Location = New System.Drawing.Point(8, 132)
        Me.lblTandemSpread.Name = "lblTandemSpread"
        Me.lblTandemSpread.Size = New System.Drawing.Size(82, 13)
        Me.lblTandemSpread.TabIndex = 8
        Me.lblTandemSpread.Text = "Tandem Spread:"
        '
        'txtMaxGrindingDepth
        '
        Me.txtMaxGrindingDepth.CausesValidation = False
        Me.txtMaxGrindingDepth.Location = New System.Drawing.Point(190, 51)
        Me.txtMaxGrindingDepth.Name = "txtMaxGrindingDepth"
        Me.txtMaxGrindingDepth.Properties.AllowNullInput = DevExpress.Utils.DefaultBoolean.[False]
        Me.txtMaxGrindingDepth.Properties.Appearance.Options.UseTextOptions = True
        Me.txtMaxGrindingDepth.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Far
        Me.txtMaxGrindingDepth.Properties.Mask.AutoComplete = DevExpress.XtraEditors.Mask.AutoCompleteType.None
        Me.txtMaxGrindingDepth.Properties.Mask.MaskType = DevExpress.XtraEditors.Mask.MaskType.RegEx
        Me.txtMaxGrindingDepth.Properties.Mask.ShowPlaceHolders = False
        Me.txtMaxGrindingDepth.Properties.Mask.UseMaskAsDisplayFormat = True
        Me.txtMaxGrindingDepth.Size = New System.Drawing.Size(80, 20)
        Me.txtMaxGrindingDepth.TabIndex = 3
        '
        'lblWheelbase
        '
        Me.lblWheelbase.Location = New System.Drawing.Point(8, 106)
        Me.lblWheelbase.Name = "lblWheelbase"
        Me.lblWheelbase.Size = New System.Drawing.Size(63, 13)
        Me.lblWheelbase.TabIndex = 6
        Me.lblWheelbase.Text = "Wheelbase:"
        '
        'txtTandemSpread
        '
        Me.txtTandemSpread.CausesValidation = False
        Me.txtTandemSpread.Location = New System.Drawing.Point(190, 129)
        Me.txtTandemSpread.Name = "txtTandemSpread"
        Me.txtTandemSpread.Properties.AllowNullInput = DevExpress.Utils.DefaultBoolean.[False]
        Me.txtTandemSpread.Properties.Appearance.Options.UseTextOptions = True
        Me.txtTandemSpread.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Far
        Me.txtTandemSpread.Properties.Mask.AutoComplete = DevExpress.XtraEditors.Mask.AutoCompleteType.None
        Me.txtTandemSpread.Properties.Mask.MaskType = DevExpress.XtraEditors.Mask.MaskType.RegEx
        Me.txtTandemSpread.Properties.Mask.ShowPlaceHolders = False
        Me.txtTandemSpread.Properties.Mask.UseMaskAsDisplayFormat = True
        Me.txtTandemSpread.Size = New System.Drawing.Size(80, 20)
        Me.txtTandemSpread.TabIndex = 9
        '
        'lblHeadPosition
        '
        Me.lblHeadPosition.Location = New System.Drawing.Point(8, 80)
        Me.lblHeadPosition.Name = "lblHeadPosition"
        Me.lblHeadPosition.Size = New System.Drawing.Size(72, 13)
        Me.lblHeadPosition.TabIndex = 4
        Me.lblHeadPosition.Text = "Head Position:"
        '
        'txtHeadPosition
        '
        Me.txtHeadPosition.CausesValidation = False
        Me.txtHeadPosition.Location = New System.Drawing.Point(190, 77)
        Me.txtHeadPosition.Name = "txtHeadPosition"
        Me.txtHeadPosition.Properties.AllowNullInput = DevExpress.Utils.DefaultBoolean.[False]
        Me.txtHeadPosition.Properties.Appearance.Options.UseTextOptions = True
        Me.txtHeadPosition.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Far
        Me.txtHeadPosition.Properties.Mask.AutoComplete = DevExpress.XtraEditors.Mask.AutoCompleteType.None
        Me.txtHeadPosition.Properties.Mask.MaskType = DevExpress.XtraEditors.Mask.MaskType.RegEx
        Me.txtHeadPosition.Properties.Mask.ShowPlaceHolders = False
        Me.txtHeadPosition.Properties.Mask.UseMaskAsDisplayFormat = True
        Me.txtHeadPosition.Size = New System.Drawing.Size(80, 20)
        Me.txtHeadPosition.TabIndex = 5
        '
        'lblMaxGrindingDepth
        '
        Me.lblMaxGrindingDepth.AccessibleRole = System.Windows.Forms.AccessibleRole.None
        Me.lblMaxGrindingDepth.AllowHtmlString = True
        Me.lblMaxGrindingDepth.Location = New System.Drawing.Point(8, 54)
        Me.lblMaxGrindingDepth.Name = "lblMaxGrindingDepth"
        Me.lblMaxGrindingDepth.Size = New System.Drawing.Size(98, 13)
        Me.lblMaxGrindingDepth.TabIndex = 2
        Me.lblMaxGrindingDepth.Text = "Max Grinding Depth:"
        '
        'txtGrinderWavelengthCutoff
        '
        Me.txtGrinderWavelengthCutoff.CausesValidation = False
        Me.txtGrinderWavelengthCutoff.Location = New System.Drawing.Point(190, 155)
        Me.txtGrinderWavelengthCutoff.Name = "txtGrinderWavelengthCutoff"
        Me.txtGrinderWavelengthCutoff.Properties.AllowNullInput = DevExpress.Utils.DefaultBoolean.[False]
        Me.txtGrinderWavelengthCutoff.Properties.Appearance.Options.UseTextOptions = True
        Me.txtGrinderWavelengthCutoff.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Far
        Me.txtGrinderWavelengthCutoff.Properties.Mask.AutoComplete = DevExpress.XtraEditors.Mask.AutoCompleteType.None
        Me.txtGrinderWavelengthCutoff.Properties.Mask.MaskType = DevExpress.XtraEditors.Mask.MaskType.RegEx
        Me.txtGrinderWavelengthCutoff.Properties.Mask.ShowPlaceHolders = False
        Me.txtGrinderWavelengthCutoff.Properties.Mask.UseMaskAsDisplayFormat = True
        Me.txtGrinderWavelengthCutoff.Size = New System.Drawing.Size(80, 20)
        Me.txtGrinderWavelengthCutoff.TabIndex = 11
        '
        'ddGrinderType
        '
        Me.ddGrinderType.Location = New System.Drawing.Point(120, 25)
        Me.ddGrinderType.Name = "ddGrinderType"
        Me.ddGrinderType.Properties.AccessibleRole = System.Windows.Forms.AccessibleRole.DropList
        Me.ddGrinderType.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.ddGrinderType.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.DisableTextEditor
        Me.ddGrinderType.Size = New System.Drawing.Size(150, 20)
        Me.ddGrinderType.TabIndex = 1
        '
        'grdLocations
        '
        Me.grdLocations.AllowCopy = True
        Me.grdLocations.AllowPaste = False
        Me.grdLocations.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.grdLocations.Location = New System.Drawing.Point(277, 0)
        Me.grdLocations.MainView = Me.gvLocations
        Me.grdLocations.Name = "grdLocations"
        Me.grdLocations.RepositoryItems.AddRange(New DevExpress.XtraEditors.Repository.RepositoryItem() {Me.ddDirection, Me.chkEnabled, Me.txtHeadHeight})
        Me.grdLocations.Size = New System.Drawing.Size(633, 152)
        Me.grdLocations.TabIndex = 1
        Me.grdLocations.ViewCollection.AddRange(New DevExpress.XtraGrid.Views.Base.BaseView() {Me.gvLocations})
        '
        'gvLocations
        '
        Me.gvLocations.Appearance.HeaderPanel.Options.UseTextOptions = True
        Me.gvLocations.Appearance.HeaderPanel.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Top
        Me.gvLocations.Appearance.ViewCaption.Options.UseTextOptions = True
        Me.gvLocations.Appearance.ViewCaption.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Near
        Me.gvLocations.GridControl = Me.grdLocations
        Me.gvLocations.Name = "gvLocations"
        Me.gvLocations.OptionsBehavior.AutoPopulateColumns = False
        Me.gvLocations.OptionsCustomization.AllowColumnMoving = False
        Me.gvLocations.OptionsCustomization.AllowFilter = False
        Me.gvLocations.OptionsCustomization.AllowGroup = False
        Me.gvLocations.OptionsCustomization.AllowSort = False
        Me.gvLocations.OptionsFind.AllowFindPanel = False
        Me.gvLocations.OptionsMenu.EnableColumnMenu = False
        Me.gvLocations.OptionsNavigation.UseTabKey = False
        Me.gvLocations.OptionsSelection.EnableAppearanceFocusedRow = False
        Me.gvLocations.OptionsView.AllowHtmlDrawHeaders = True
        Me.gvLocations.OptionsView.ColumnAutoWidth = False
        Me.gvLocations.OptionsView.ShowGroupPanel = False
        '
        'ddDirection
        '
        Me.ddDirection.AutoHeight = False
        Me.ddDirection.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.ddDirection.Name = "ddDirection"
        Me.ddDirection.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.DisableTextEditor
        '
        'chkEnabled
        '
        Me.chkEnabled.AutoHeight = False
        Me.chkEnabled.Name = "chkEnabled"
        '
        'txtHeadHeight
        '
        Me.txtHeadHeight.AutoHeight = False
        Me.txtHeadHeight.Mask.AutoComplete = DevExpress.XtraEditors.Mask.AutoCompleteType.None
        Me.txtHeadHeight.Mask.MaskType = DevExpress.XtraEditors.Mask.MaskType.RegEx
        Me.txtHeadHeight.Mask.ShowPlaceHolders = False
        Me.txtHeadHeight.Name = "txtHeadHeight"
        '
        'txtTotalGround
        '
        Me.txtTotalGround.Location = New System.Drawing.Point(412, 155)
        Me.txtTotalGround.Name = "txtTotalGround"
        Me.txtTotalGround.Properties.Appearance.Options.UseTextOptions = True
        Me.txtTotalGround.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Far
        Me.txtTotalGround.Properties.ReadOnly = True
        Me.txtTotalGround.Size = New System.Drawing.Size(100, 20)
        Me.txtTotalGround.TabIndex = 3
        '
        'chartLocations
        '
        Me.chartLocations.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.chartLocations.ShowToolbar = True
        Me.chartLocations.ShowLegend = False
        Me.chartLocations.Location = New System.Drawing.Point(0, 183)
        Me.chartLocations.Name = "chartLocations"
        Me.chartLocations.AllowZoom = False
        Me.chartLocations.AllowPrint = True
        Me.chartLocations.ShowCursor = False
        Me.chartLocations.Size = New System.Drawing.Size(910, 276)
        Me.chartLocations.ShowScrollBar = False
        Me.chartLocations.TabIndex = 4
        '
        'ucOWLGrinding
        '
        Me.Appearance.BackColor = System.Drawing.Color.White
        Me.Appearance.Options.UseBackColor = True
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.lblTotalGround)
        Me.Controls.Add(Me.chartLocations)
        Me.Controls.Add(Me.grpGrinder)
        Me.Controls.Add(Me.grdLocations)
        Me.Controls.Add(Me.txtTotalGround)
        Me.LookAndFeel.UseDefaultLookAndFeel = False
        Me.Name = "ucOWLGrinding"
        Me.Size = New System.Drawing.Size(910, 459)
        CType(Me.grpGrinder, System.ComponentModel.ISupportInitialize).EndInit()
        Me.grpGrinder.ResumeLayout(False)
        Me.grpGrinder.PerformLayout()
        CType(Me.txtWheelbase.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtMaxGrindingDepth.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtTandemSpread.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtHeadPosition.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtGrinderWavelengthCutoff.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ddGrinderType.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.grdLocations, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.gvLocations, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ddDirection, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.chkEnabled, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtHeadHeight, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtTotalGround.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Private WithEvents grdLocations As LORDATIX.UI.Win.DXGridEx
    Private WithEvents gvLocations As DevExpress.XtraGrid.Views.Grid.GridView
    Private WithEvents ddDirection As DevExpress.XtraEditors.Repository.RepositoryItemComboBox
    Private WithEvents chkEnabled As DevExpress.XtraEditors.Repository.RepositoryItemCheckEdit
    Private WithEvents chartLocations As ucChart
    Private WithEvents txtMaxGrindingDepth As LORDATIX.UI.Win.DxNumericTextBox
    Private WithEvents txtWheelbase As LORDATIX.UI.Win.DxNumericTextBox
    Private WithEvents txtTandemSpread As LORDATIX.UI.Win.DxNumericTextBox
    Private WithEvents txtGrinderWavelengthCutoff As LORDATIX.UI.Win.DxNumericTextBox
    Private WithEvents txtHeadPosition As LORDATIX.UI.Win.DxNumericTextBox
    Private WithEvents ddGrinderType As LORDATIX.UI.Win.DXComboBox3
    Private WithEvents txtHeadHeight As LORDATIX.UI.Win.RepositoryItemDxNumericTextBox
    Private WithEvents txtTotalGround As DevExpress.XtraEditors.TextEdit
    Private WithEvents grpGrinder As DevExpress.XtraEditors.GroupControl
    Friend WithEvents lblGrinderType As DevExpress.XtraEditors.LabelControl
    Friend WithEvents lblGrinderWavelengthCutoff As DevExpress.XtraEditors.LabelControl
    Friend WithEvents lblTandemSpread As DevExpress.XtraEditors.LabelControl
    Friend WithEvents lblWheelbase As DevExpress.XtraEditors.LabelControl
    Friend WithEvents lblHeadPosition As DevExpress.XtraEditors.LabelControl
    Friend WithEvents lblMaxGrindingDepth As DevExpress.XtraEditors.LabelControl
    Private WithEvents lblTotalGround As DevExpress.XtraEditors.LabelControl
End Class
End Namespace
