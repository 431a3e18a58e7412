Namespace ZaldaTix.WinForms
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ucAnalysisPGMain
    Inherits IAnalysisControl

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
        Me.mnuNav = New DevExpress.XtraBars.PopupMenu(Me.components)
        Me.mnuNavSimulation = New DevExpress.XtraBars.BarButtonItem()
        Me.mnuNavScallops = New DevExpress.XtraBars.BarButtonItem()
        Me.bmPG = New DevExpress.XtraBars.BarManager(Me.components)
        Me.barDockControlTop = New DevExpress.XtraBars.BarDockControl()
        Me.barDockControlBottom = New DevExpress.XtraBars.BarDockControl()
        Me.barDockControlLeft = New DevExpress.XtraBars.BarDockControl()
        Me.barDockControlRight = New DevExpress.XtraBars.BarDockControl()
        Me.txtBaselength = New LORDATIX.UI.Win.DxNumericTextBox()
        Me.btnWheelOffsets = New DevExpress.XtraEditors.SimpleButton()
        Me.rgIndexType = New DevExpress.XtraEditors.RadioGroup()
        Me.txtScallopIncrement = New LORDATIX.UI.Win.DxNumericTextBox()
        Me.txtMinScallopHeight = New LORDATIX.UI.Win.DxNumericTextBox()
        Me.ucProfiles = New ZaldaTix.WinForms.ProfileSelector()
        Me.txtMinScallopWidth = New LORDATIX.UI.Win.DxNumericTextBox()
        Me.txtBlankingBand = New LORDATIX.UI.Win.DxNumericTextBox()
        Me.grpInputs = New DevExpress.XtraEditors.GroupControl()
        Me.lblBaselength = New DevExpress.XtraEditors.LabelControl()
        Me.lblScallopIncrement = New DevExpress.XtraEditors.LabelControl()
        Me.lblMinScallopHeight = New DevExpress.XtraEditors.LabelControl()
        Me.lblMinScallopWidth = New DevExpress.XtraEditors.LabelControl()
        Me.lblBlankingBand = New DevExpress.XtraEditors.LabelControl()
        Me.grpResults = New DevExpress.XtraEditors.GroupControl()
        CType(Me.grdControls, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.pnlMaster.SuspendLayout()
        CType(Me.mnuNav, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.bmPG, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtBaselength.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.rgIndexType.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtScallopIncrement.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtMinScallopHeight.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtMinScallopWidth.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtBlankingBand.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.grpInputs, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.grpInputs.SuspendLayout()
        CType(Me.grpResults, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'grdControls
        '
        Me.grdControls.Size = New System.Drawing.Size(646, 33)
        '
        'pnlMaster
        '
        Me.pnlMaster.Controls.Add(Me.grpInputs)
        Me.pnlMaster.Controls.Add(Me.ucProfiles)
        Me.pnlMaster.Controls.Add(Me.grpResults)
        Me.pnlMaster.Size = New System.Drawing.Size(646, 487)
        '
        'mnuNav
        '
        Me.mnuNav.LinksPersistInfo.AddRange(New DevExpress.XtraBars.LinkPersistInfo() {New DevExpress.XtraBars.LinkPersistInfo(Me.mnuNavSimulation), New DevExpress.XtraBars.LinkPersistInfo(Me.mnuNavScallops)})
        Me.mnuNav.Manager = Me.bmPG
        Me.mnuNav.Name = "mnuNav"
        '
        'mnuNavSimulation
        '
        Me.mnuNavSimulation.ButtonStyle = DevExpress.XtraBars.BarButtonStyle.Check
        Me.mnuNavSimulation.Caption = "mnuNavSimulation"
        Me.mnuNavSimulation.GroupIndex = 1
        Me.mnuNavSimulation.Id = 0
        Me.mnuNavSimulation.Name = "mnuNavSimulation"
        '
        'mnuNavScallops
        '
        Me.mnuNavScallops.ButtonStyle = DevExpress.XtraBars.BarButtonStyle.Check
        Me.mnuNavScallops.Caption = "mnuNavScallops"
        Me.mnuNavScallops.GroupIndex = 1
        Me.mnuNavScallops.Id = 1
        Me.mnuNavScallops.Name = "mnuNavScallops"
        '
        'bmPG
        '
        Me.bmPG.DockControls.Add(Me.barDockControlTop)
        Me.bmPG.DockControls.Add(Me.barDockControlBottom)
        Me.bmPG.DockControls.Add(Me.barDockControlLeft)
        Me.bmPG.DockControls.Add(Me.barDockControlRight)
        Me.bmPG.Form = Me
        Me.bmPG.Items.AddRange(New DevExpress.XtraBars.BarItem() {Me.mnuNavSimulation, Me.mnuNavScallops})
        Me.bmPG.MaxItemId = 2
        '
        'barDockControlTop
        '
        Me.barDockControlTop.CausesValidation = False
        Me.barDockControlTop.Dock = System.Windows.Forms.DockStyle.Top
        Me.barDockControlTop.Location = New System.Drawing.Point(0, 0)
        Me.barDockControlTop.Size = New System.Drawing.Size(646, 0)
        '
        'barDockControlBottom
        '
        Me.barDockControlBottom.CausesValidation = False
        Me.barDockControlBottom.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.barDockControlBottom.Location = New System.Drawing.Point(0, 542)
        Me.barDockControlBottom.Size = New System.Drawing.Size(646, 0)
        '
        'barDockControlLeft
        '
        Me.barDockControlLeft.CausesValidation = False
        Me.barDockControlLeft.Dock = System.Windows.Forms.DockStyle.Left
        Me.barDockControlLeft.Location = New System.Drawing.Point(0, 0)
        Me.barDockControlLeft.Size = New System.Drawing.Size(0, 542)
        '
        'barDockControlRight
        '
        Me.barDockControlRight.CausesValidation = False
        Me.barDockControlRight.Dock = System.Windows.Forms.DockStyle.Right
        Me.barDockControlRight.Location = New System.Drawing.Point(646, 0)
        Me.barDockControlRight.Size = New System.Drawing.Size(0, 542)
        '
        'txtBaselength
        '
        Me.txtBaselength.CausesValidation = False
        Me.txtBaselength.EnterMoveNextControl = True
        Me.txtBaselength.Location = New System.Drawing.Point(205, 129)
        Me.txtBaselength.Name = "txtBaselength"
        Me.txtBaselength.Properties.AllowNullInput = DevExpress.Utils.DefaultBoolean.[False]
        Me.txtBaselength.Properties.Appearance.Options.UseTextOptions = True
        Me.txtBaselength.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Far
        Me.txtBaselength.Properties.DisplayFormat.FormatType = DevExpress.Utils.FormatType.Custom
        Me.txtBaselength.Properties.Mask.AutoComplete = DevExpress.XtraEditors.Mask.AutoCompleteType.None
        Me.txtBaselength.Properties.Mask.MaskType = DevExpress.XtraEditors.Mask.MaskType.RegEx
        Me.txtBaselength.Properties.Mask.ShowPlaceHolders = False
        Me.txtBaselength.Properties.Mask.UseMaskAsDisplayFormat = True
        Me.txtBaselength.Size = New System.Drawing.Size(80, 20)
        Me.txtBaselength.TabIndex = 9
        '
        'btnWheelOffsets
        '
        Me.btnWheelOffsets.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnWheelOffsets.Location = New System.Drawing.Point(175, 155)
        Me.btnWheelOffsets.Name = "btnWheelOffsets"
        Me.btnWheelOffsets.Size = New System.Drawing.Size(110, 22)
        Me.btnWheelOffsets.TabIndex = 11
        Me.btnWheelOffsets.Text = "btnWheelOffsets"
        '
        'rgIndexType
        '
        Me.rgIndexType.AutoSizeInLayoutControl = True
        Me.rgIndexType.Location = New System.Drawing.Point(6, 155)
        Me.rgIndexType.Name = "rgIndexType"
        Me.rgIndexType.Properties.Items.AddRange(New DevExpress.XtraEditors.Controls.RadioGroupItem() {New DevExpress.XtraEditors.Controls.RadioGroupItem(), New DevExpress.XtraEditors.Controls.RadioGroupItem()})
        Me.rgIndexType.Size = New System.Drawing.Size(153, 56)
        Me.rgIndexType.TabIndex = 10
        '
        'txtScallopIncrement
        '
        Me.txtScallopIncrement.CausesValidation = False
        Me.txtScallopIncrement.EnterMoveNextControl = True
        Me.txtScallopIncrement.Location = New System.Drawing.Point(205, 103)
        Me.txtScallopIncrement.Name = "txtScallopIncrement"
        Me.txtScallopIncrement.Properties.AllowNullInput = DevExpress.Utils.DefaultBoolean.[False]
        Me.txtScallopIncrement.Properties.Appearance.Options.UseTextOptions = True
        Me.txtScallopIncrement.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Far
        Me.txtScallopIncrement.Properties.DisplayFormat.FormatType = DevExpress.Utils.FormatType.Custom
        Me.txtScallopIncrement.Properties.Mask.AutoComplete = DevExpress.XtraEditors.Mask.AutoCompleteType.None
        Me.txtScallopIncrement.Properties.Mask.MaskType = DevExpress.XtraEditors.Mask.MaskType.RegEx
        Me.txtScallopIncrement.Properties.Mask.ShowPlaceHolders = False
        Me.txtScallopIncrement.Properties.Mask.UseMaskAsDisplayFormat = True
        Me.txtScallopIncrement.Size = New System.Drawing.Size(80, 20)
        Me.txtScallopIncrement.TabIndex = 7
        '
        'txtMinScallopHeight
        '
        Me.txtMinScallopHeight.CausesValidation = False
        Me.txtMinScallopHeight.EnterMoveNextControl = True
        Me.txtMinScallopHeight.Location = New System.Drawing.Point(205, 77)
        Me.txtMinScallopHeight.Name = "txtMinScallopHeight"
        Me.txtMinScallopHeight.Properties.AllowNullInput = DevExpress.Utils.DefaultBoolean.[False]
        Me.txtMinScallopHeight.Properties.Appearance.Options.UseTextOptions = True
        Me.txtMinScallopHeight.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Far
        Me.txtMinScallopHeight.Properties.Mask.AutoComplete = DevExpress.XtraEditors.Mask.AutoCompleteType.None
        Me.txtMinScallopHeight.Properties.Mask.MaskType = DevExpress.XtraEditors.Mask.MaskType.RegEx
        Me.txtMinScallopHeight.Properties.Mask.ShowPlaceHolders = False
        Me.txtMinScallopHeight.Properties.Mask.UseMaskAsDisplayFormat = True
        Me.txtMinScallopHeight.Size = New System.Drawing.Size(80, 20)
        Me.txtMinScallopHeight.TabIndex = 5
        '
        'ucProfiles
        '
        Me.ucProfiles.AllowBasisSelection = False
        Me.ucProfiles.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ucProfiles.Appearance.BackColor = System.Drawing.Color.White
        Me.ucProfiles.Appearance.Options.UseBackColor = True
        Me.ucProfiles.Location = New System.Drawing.Point(292, 0)
        Me.ucProfiles.LookAndFeel.UseDefaultLookAndFeel = False
        Me.ucProfiles.Name = "ucProfiles"
        Me.ucProfiles.Size = New System.Drawing.Size(354, 218)
        Me.ucProfiles.TabIndex = 1
        '
        'txtMinScallopWidth
        '
        Me.txtMinScallopWidth.CausesValidation = False
        Me.txtMinScallopWidth.EnterMoveNextControl = True
        Me.txtMinScallopWidth.Location = New System.Drawing.Point(205, 51)
        Me.txtMinScallopWidth.Name = "txtMinScallopWidth"
        Me.txtMinScallopWidth.Properties.AllowNullInput = DevExpress.Utils.DefaultBoolean.[False]
        Me.txtMinScallopWidth.Properties.Appearance.Options.UseTextOptions = True
        Me.txtMinScallopWidth.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Far
        Me.txtMinScallopWidth.Properties.Mask.AutoComplete = DevExpress.XtraEditors.Mask.AutoCompleteType.None
        Me.txtMinScallopWidth.Properties.Mask.MaskType = DevExpress.XtraEditors.Mask.MaskType.RegEx
        Me.txtMinScallopWidth.Properties.Mask.ShowPlaceHolders = False
        Me.txtMinScallopWidth.Properties.Mask.UseMaskAsDisplayFormat = True
        Me.txtMinScallopWidth.Size = New System.Drawing.Size(80, 20)
        Me.txtMinScallopWidth.TabIndex = 3
        '
        'txtBlankingBand
        '
        Me.txtBlankingBand.CausesValidation = False
        Me.txtBlankingBand.EnterMoveNextControl = True
        Me.txtBlankingBand.Location = New System.Drawing.Point(205, 25)
        Me.txtBlankingBand.Name = "txtBlankingBand"
        Me.txtBlankingBand.Properties.AllowNullInput = DevExpress.Utils.DefaultBoolean.[False]
        Me.txtBlankingBand.Properties.Appearance.Options.UseTextOptions = True
        Me.txtBlankingBand.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Far
        Me.txtBlankingBand.Properties.DisplayFormat.FormatType = DevExpress.Utils.FormatType.Custom
        Me.txtBlankingBand.Properties.Mask.AutoComplete = DevExpress.XtraEditors.Mask.AutoCompleteType.None
        Me.txtBlankingBand.Properties.Mask.MaskType = DevExpress.XtraEditors.Mask.MaskType.RegEx
        Me.txtBlankingBand.Properties.Mask.ShowPlaceHolders = False
        Me.txtBlankingBand.Properties.Mask.UseMaskAsDisplayFormat = True
        Me.txtBlankingBand.Size = New System.Drawing.Size(80, 20)
        Me.txtBlankingBand.TabIndex = 1
        '
        'grpInputs
        '
        Me.grpInputs.Controls.Add(Me.lblBaselength)
        Me.grpInputs.Controls.Add(Me.lblScallopIncrement)
        Me.grpInputs.Controls.Add(Me.lblMinScallopHeight)
        Me.grpInputs.Controls.Add(Me.lblMinScallopWidth)
        Me.grpInputs.Controls.Add(Me.lblBlankingBand)
        Me.grpInputs.Controls.Add(Me.txtBlankingBand)
        Me.grpInputs.Controls.Add(Me.txtMinScallopWidth)
        Me.grpInputs.Controls.Add(Me.txtMinScallopHeight)
        Me.grpInputs.Controls.Add(Me.txtScallopIncrement)
        Me.grpInputs.Controls.Add(Me.btnWheelOffsets)
        Me.grpInputs.Controls.Add(Me.txtBaselength)
        Me.grpInputs.Controls.Add(Me.rgIndexType)
        Me.grpInputs.Location = New System.Drawing.Point(0, 2)
        Me.grpInputs.Name = "grpInputs"
        Me.grpInputs.Size = New System.Drawing.Size(290, 218)
        Me.grpInputs.TabIndex = 0
        Me.grpInputs.Text = "grpInputs"
        '
        'lblBaselength
        '
        Me.lblBaselength.Location = New System.Drawing.Point(6, 132)
        Me.lblBaselength.Name = "lblBaselength"
        Me.lblBaselength.Size = New System.Drawing.Size(63, 13)
        Me.lblBaselength.TabIndex = 8
        Me.lblBaselength.Text = "lblBaselength"
        '
        'lblScallopIncrement
        '
        Me.lblScallopIncrement.Location = New System.Drawing.Point(6, 106)
        Me.lblScallopIncrement.Name = "lblScallopIncrement"
        Me.lblScallopIncrement.Size = New System.Drawing.Size(92, 13)
        Me.lblScallopIncrement.TabIndex = 6
        Me.lblScallopIncrement.Text = "lblScallopIncrement"
        '
        'lblMinScallopHeight
        '
        Me.lblMinScallopHeight.Location = New System.Drawing.Point(6, 80)
        Me.lblMinScallopHeight.Name = "lblMinScallopHeight"
        Me.lblMinScallopHeight.Size = New System.Drawing.Size(90, 13)
        Me.lblMinScallopHeight.TabIndex = 4
        Me.lblMinScallopHeight.Text = "lblMinScallopHeight"
        '
        'lblMinScallopWidth
        '
        Me.lblMinScallopWidth.Location = New System.Drawing.Point(6, 54)
        Me.lblMinScallopWidth.Name = "lblMinScallopWidth"
        Me.lblMinScallopWidth.Size = New System.Drawing.Size(87, 13)
        Me.lblMinScallopWidth.TabIndex = 2
        Me.lblMinScallopWidth.Text = "lblMinScallopWidth"
        '
        'lblBlankingBand
        '
        Me.lblBlankingBand.Location = New System.Drawing.Point(6, 28)
        Me.lblBlankingBand.Name = "lblBlankingBand"
        Me.lblBlankingBand.Size = New System.Drawing.Size(73, 13)
        Me.lblBlankingBand.TabIndex = 0
        Me.lblBlankingBand.Text = "lblBlankingBand"
        '
        'grpResults
        '
        Me.grpResults.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.grpResults.Location = New System.Drawing.Point(0, 219)
        Me.grpResults.Name = "grpResults"
        Me.grpResults.Size = New System.Drawing.Size(646, 267)
        Me.grpResults.TabIndex = 2
        Me.grpResults.Text = "grpResults"
        '
        'ucAnalysisPGMain
        '
        Me.Appearance.BackColor = System.Drawing.Color.White
        Me.Appearance.Options.UseBackColor = True
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.barDockControlLeft)
        Me.Controls.Add(Me.barDockControlRight)
        Me.Controls.Add(Me.barDockControlBottom)
        Me.Controls.Add(Me.barDockControlTop)
        Me.LookAndFeel.UseDefaultLookAndFeel = False
        Me.Name = "ucAnalysisPGMain"
        Me.Size = New System.Drawing.Size(646, 542)
        Me.Controls.SetChildIndex(Me.barDockControlTop, 0)
        Me.Controls.SetChildIndex(Me.barDockControlBottom, 0)
        Me.Controls.SetChildIndex(Me.barDockControlRight, 0)
        Me.Controls.SetChildIndex(Me.barDockControlLeft, 0)
        Me.Controls.SetChildIndex(Me.grdControls, 0)
        Me.Controls.SetChildIndex(Me.pnlMaster, 0)
        CType(Me.grdControls, System.ComponentModel.ISupportInitialize).EndInit()
        Me.pnlMaster.ResumeLayout(False)
        CType(Me.mnuNav, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.bmPG, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtBaselength.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.rgIndexType.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtScallopIncrement.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtMinScallopHeight.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtMinScallopWidth.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtBlankingBand.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.grpInputs, System.ComponentModel.ISupportInitialize).EndInit()
        Me.grpInputs.ResumeLayout(False)
        Me.grpInputs.PerformLayout()
        CType(Me.grpResults, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Private WithEvents btnWheelOffsets As DevExpress.XtraEditors.SimpleButton
    Private WithEvents rgIndexType As DevExpress.XtraEditors.RadioGroup
    Private WithEvents txtScallopIncrement As LORDATIX.UI.Win.DxNumericTextBox
    Private WithEvents txtMinScallopHeight As LORDATIX.UI.Win.DxNumericTextBox
    Private WithEvents txtMinScallopWidth As LORDATIX.UI.Win.DxNumericTextBox
    Private WithEvents txtBlankingBand As LORDATIX.UI.Win.DxNumericTextBox
    Private WithEvents ucProfiles As ProfileSelector
    Private WithEvents bmPG As DevExpress.XtraBars.BarManager
    Friend WithEvents barDockControlTop As DevExpress.XtraBars.BarDockControl
    Friend WithEvents barDockControlBottom As DevExpress.XtraBars.BarDockControl
    Friend WithEvents barDockControlLeft As DevExpress.XtraBars.BarDockControl
    Friend WithEvents barDockControlRight As DevExpress.XtraBars.BarDockControl
    Private WithEvents mnuNav As DevExpress.XtraBars.PopupMenu
    Private WithEvents mnuNavSimulation As DevExpress.XtraBars.BarButtonItem
    Private WithEvents mnuNavScallops As DevExpress.XtraBars.BarButtonItem
    Private WithEvents txtBaselength As LORDATIX.UI.Win.DxNumericTextBox
    Private WithEvents lblBaselength As DevExpress.XtraEditors.LabelControl
    Private WithEvents lblScallopIncrement As DevExpress.XtraEditors.LabelControl
    Private WithEvents lblMinScallopHeight As DevExpress.XtraEditors.LabelControl
    Private WithEvents lblMinScallopWidth As DevExpress.XtraEditors.LabelControl
    Private WithEvents lblBlankingBand As DevExpress.XtraEditors.LabelControl
    Private WithEvents grpResults As DevExpress.XtraEditors.GroupControl
    Private WithEvents grpInputs As DevExpress.XtraEditors.GroupControl
End Class
End Namespace
