Namespace ZaldaTix.WinForms
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ucAnalysisPSDMain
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
        Me.mnuNavElevationWL = New DevExpress.XtraBars.BarButtonItem()
        Me.mnuNavElevationWN = New DevExpress.XtraBars.BarButtonItem()
        Me.mnuNavSlopeWL = New DevExpress.XtraBars.BarButtonItem()
        Me.mnuNavSlopeWN = New DevExpress.XtraBars.BarButtonItem()
        Me.bmPSD = New DevExpress.XtraBars.BarManager(Me.components)
        Me.barDockControlTop = New DevExpress.XtraBars.BarDockControl()
        Me.barDockControlBottom = New DevExpress.XtraBars.BarDockControl()
        Me.barDockControlLeft = New DevExpress.XtraBars.BarDockControl()
        Me.barDockControlRight = New DevExpress.XtraBars.BarDockControl()
        Me.chartResults = New ucChart()
        Me.ucProfiles = New ProfileSelector()
        Me.txtFreqInterval = New LORDATIX.UI.Win.DxNumericTextBox()
        Me.txtBandsPerOctave = New LORDATIX.UI.Win.DxNumericTextBox()
        Me.chkOctaveBands = New DevExpress.XtraEditors.CheckEdit()
        Me.pnlInputs = New DevExpress.XtraEditors.PanelControl()
        Me.lblFreqInterval = New DevExpress.XtraEditors.LabelControl()
        Me.lblBandsPerOctave = New DevExpress.XtraEditors.LabelControl()
        CType(Me.pnlHeader, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.pnlMain.SuspendLayout()
        CType(Me.mnuNav, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.bmPSD, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtFreqInterval.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtBandsPerOctave.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.chkOctaveBands.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.pnlInputs, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.pnlInputs.SuspendLayout()
        Me.SuspendLayout()
        '
        'pnlHeader
        '
        Me.pnlHeader.Size = New System.Drawing.Size(673, 33)
        '
        'pnlMain
        '
        Me.pnlMain.Controls.Add(Me.ucProfiles)
        Me.pnlMain.Controls.Add(Me.pnlInputs)
        Me.pnlMain.Controls.Add(Me.chartResults)
        Me.pnlMain.Size = New System.Drawing.Size(673, 441)
        '
        'mnuNav
        '
        Me.mnuNav.LinksPersistInfo.AddRange(New DevExpress.XtraBars.LinkPersistInfo() {New DevExpress.XtraBars.LinkPersistInfo(Me.mnuNavElevationWL), New DevExpress.XtraBars.LinkPersistInfo(Me.mnuNavElevationWN), New DevExpress.XtraBars.LinkPersistInfo(Me.mnuNavSlopeWL), New DevExpress.XtraBars.LinkPersistInfo(Me.mnuNavSlopeWN)})
        Me.mnuNav.Manager = Me.bmPSD
        Me.mnuNav.Name = "mnuNav"
        '
        'mnuNavElevationWL
        '
        Me.mnuNavElevationWL.ButtonStyle = DevExpress.XtraBars.BarButtonStyle.Check
        Me.mnuNavElevationWL.Caption = "mnuNavElevationWL"
        Me.mnuNavElevationWL.GroupIndex = 1
        Me.mnuNavElevationWL.Id = 0
        Me.mnuNavElevationWL.Name = "mnuNavElevationWL"
        '
        'mnuNavElevationWN
        '
        Me.mnuNavElevationWN.ButtonStyle = DevExpress.XtraBars.BarButtonStyle.Check
        Me.mnuNavElevationWN.Caption = "mnuNavElevationWN"
        Me.mnuNavElevationWN.GroupIndex = 1
        Me.mnuNavElevationWN.Id = 1
        Me.mnuNavElevationWN.Name = "mnuNavElevationWN"
        '
        'mnuNavSlopeWL
        '
        Me.mnuNavSlopeWL.ButtonStyle = DevExpress.XtraBars.BarButtonStyle.Check
        Me.mnuNavSlopeWL.Caption = "mnuNavSlopeWL"
        Me.mnuNavSlopeWL.GroupIndex = 1
        Me.mnuNavSlopeWL.Id = 2
        Me.mnuNavSlopeWL.Name = "mnuNavSlopeWL"
        '
        'mnuNavSlopeWN
        '
        Me.mnuNavSlopeWN.ButtonStyle = DevExpress.XtraBars.BarButtonStyle.Check
        Me.mnuNavSlopeWN.Caption = "mnuNavSlopeWN"
        Me.mnuNavSlopeWN.GroupIndex = 1
        Me.mnuNavSlopeWN.Id = 3
        Me.mnuNavSlopeWN.Name = "mnuNavSlopeWN"
        '
        'bmPSD
        '
        Me.bmPSD.DockControls.Add(Me.barDockControlTop)
        Me.bmPSD.DockControls.Add(Me.barDockControlBottom)
        Me.bmPSD.DockControls.Add(Me.barDockControlLeft)
        Me.bmPSD.DockControls.Add(Me.barDockControlRight)
        Me.bmPSD.Form = Me
        Me.bmPSD.Items.AddRange(New DevExpress.XtraBars.BarItem() {Me.mnuNavElevationWL, Me.mnuNavElevationWN, Me.mnuNavSlopeWL, Me.mnuNavSlopeWN})
        Me.bmPSD.MaxItemId = 4
        '
        'barDockControlTop
        '
        Me.barDockControlTop.CausesValidation = False
        Me.barDockControlTop.Dock = System.Windows.Forms.DockStyle.Top
        Me.barDockControlTop.Location = New System.Drawing.Point(0, 0)
        Me.barDockControlTop.Size = New System.Drawing.Size(673, 0)
        '
        'barDockControlBottom
        '
        Me.barDockControlBottom.CausesValidation = False
        Me.barDockControlBottom.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.barDockControlBottom.Location = New System.Drawing.Point(0, 496)
        Me.barDockControlBottom.Size = New System.Drawing.Size(673, 0)
        '
        'barDockControlLeft
        '
        Me.barDockControlLeft.CausesValidation = False
        Me.barDockControlLeft.Dock = System.Windows.Forms.DockStyle.Left
        Me.barDockControlLeft.Location = New System.Drawing.Point(0, 0)
        Me.barDockControlLeft.Size = New System.Drawing.Size(0, 496)
        '
        'barDockControlRight
        '
        Me.barDockControlRight.CausesValidation = False
        Me.barDockControlRight.Dock = System.Windows.Forms.DockStyle.Right
        Me.barDockControlRight.Location = New System.Drawing.Point(673, 0)
        Me.barDockControlRight.Size = New System.Drawing.Size(0, 496)
        '
        'chartResults
        '
        Me.chartResults.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.chartResults.CanZoom = False
        Me.chartResults.HideToolbar = False
        Me.chartResults.Location = New System.Drawing.Point(0, 135)
        Me.chartResults.Name = "chartResults"
        Me.chartResults.ShowCrosshairs = True
        Me.chartResults.ShowDragButtons = True
        Me.chartResults.ShowRubberBandzoom = False
        Me.chartResults.Size = New System.Drawing.Size(673, 306)
        Me.chartResults.Stacked = False
        Me.chartResults.TabIndex = 2
        '
        'ucProfiles
        '
        Me.ucProfiles.AllowEventForwarding = False
        Me.ucProfiles.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ucProfiles.Appearance.BackColor = System.Drawing.Color.White
        Me.ucProfiles.Appearance.Options.UseBackColor = True
        Me.ucProfiles.Location = New System.Drawing.Point(322, 0)
        Me.ucProfiles.LookAndFeel.UseDefaultLookAndFeel = False
        Me.ucProfiles.Name = "ucProfiles"
        Me.ucProfiles.Size = New System.Drawing.Size(351, 133)
        Me.ucProfiles.TabIndex = 1
        '
        'txtFreqInterval
        '
        Me.txtFreqInterval.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtFreqInterval.CausesValidation = False
        Me.txtFreqInterval.EnterMoveNextControl = True
        Me.txtFreqInterval.Location = New System.Drawing.Point(235, 56)
        Me.txtFreqInterval.Name = "txtFreqInterval"
        Me.txtFreqInterval.Properties.AllowNullInput = DevExpress.Utils.DefaultBoolean.[False]
        Me.txtFreqInterval.Properties.Appearance.Options.UseTextOptions = True
        Me.txtFreqInterval.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Far
        Me.txtFreqInterval.Properties.Mask.AutoComplete = DevExpress.XtraEditors.Mask.AutoCompleteType.None
        Me.txtFreqInterval.Properties.Mask.MaskType = DevExpress.XtraEditors.Mask.MaskType.RegEx
        Me.txtFreqInterval.Properties.Mask.ShowPlaceHolders = False
        Me.txtFreqInterval.Properties.Mask.UseMaskAsDisplayFormat = True
        Me.txtFreqInterval.Size = New System.Drawing.Size(80, 20)
        Me.txtFreqInterval.TabIndex = 3
        '
        'txtBandsPerOctave
        '
        Me.txtBandsPerOctave.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtBandsPerOctave.CausesValidation = False
        Me.txtBandsPerOctave.EnterMoveNextControl = True
        Me.txtBandsPerOctave.Location = New System.Drawing.Point(235, 30)
        Me.txtBandsPerOctave.Name = "txtBandsPerOctave"
        Me.txtBandsPerOctave.Properties.AllowNullInput = DevExpress.Utils.DefaultBoolean.[False]
        Me.txtBandsPerOctave.Properties.Appearance.Options.UseTextOptions = True
        Me.txtBandsPerOctave.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Far
        Me.txtBandsPerOctave.Properties.Mask.AutoComplete = DevExpress.XtraEditors.Mask.AutoCompleteType.None
        Me.txtBandsPerOctave.Properties.Mask.MaskType = DevExpress.XtraEditors.Mask.MaskType.RegEx
        Me.txtBandsPerOctave.Properties.Mask.ShowPlaceHolders = False
        Me.txtBandsPerOctave.Properties.Mask.UseMaskAsDisplayFormat = True
        Me.txtBandsPerOctave.Size = New System.Drawing.Size(80, 20)
        Me.txtBandsPerOctave.TabIndex = 1
        '
        'chkOctaveBands
        '
        Me.chkOctaveBands.Location = New System.Drawing.Point(8, 5)
        Me.chkOctaveBands.Name = "chkOctaveBands"
        Me.chkOctaveBands.Properties.Caption = "chkOctaveBands"
        Me.chkOctaveBands.Size = New System.Drawing.Size(182, 19)
        Me.chkOctaveBands.TabIndex = 0
        '
        'pnlInputs
        '
        Me.pnlInputs.Controls.Add(Me.lblFreqInterval)
        Me.pnlInputs.Controls.Add(Me.lblBandsPerOctave)
        Me.pnlInputs.Controls.Add(Me.chkOctaveBands)
        Me.pnlInputs.Controls.Add(Me.txtBandsPerOctave)
        Me.pnlInputs.Controls.Add(Me.txtFreqInterval)
        Me.pnlInputs.Location = New System.Drawing.Point(0, 2)
        Me.pnlInputs.Name = "pnlInputs"
        Me.pnlInputs.Size = New System.Drawing.Size(320, 133)
        Me.pnlInputs.TabIndex = 0
        '
        'lblFreqInterval
        '
        Me.lblFreqInterval.Location = New System.Drawing.Point(10, 59)
        Me.lblFreqInterval.Name = "lblFreqInterval"
        Me.lblFreqInterval.Size = New System.Drawing.Size(70, 13)
        Me.lblFreqInterval.TabIndex = 2
        Me.lblFreqInterval.Text = "lblFreqInterval"
        '
        'lblBandsPerOctave
        '
        Me.lblBandsPerOctave.Location = New System.Drawing.Point(10, 33)
        Me.lblBandsPerOctave.Name = "lblBandsPerOctave"
        Me.lblBandsPerOctave.Size = New System.Drawing.Size(90, 13)
        Me.lblBandsPerOctave.TabIndex = 0
        Me.lblBandsPerOctave.Text = "lblBandsPerOctave"
        '
        'ucAnalysisPSDMain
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
        Me.Name = "ucAnalysisPSDMain"
        Me.Size = New System.Drawing.Size(673, 496)
        Me.Controls.SetChildIndex(Me.barDockControlTop, 0)
        Me.Controls.SetChildIndex(Me.barDockControlBottom, 0)
        Me.Controls.SetChildIndex(Me.barDockControlRight, 0)
        Me.Controls.SetChildIndex(Me.barDockControlLeft, 0)
        Me.Controls.SetChildIndex(Me.pnlHeader, 0)
        Me.Controls.SetChildIndex(Me.pnlMain, 0)
        CType(Me.pnlHeader, System.ComponentModel.ISupportInitialize).EndInit()
        Me.pnlMain.ResumeLayout(False)
        CType(Me.mnuNav, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.bmPSD, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtFreqInterval.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtBandsPerOctave.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.chkOctaveBands.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.pnlInputs, System.ComponentModel.ISupportInitialize).EndInit()
        Me.pnlInputs.ResumeLayout(False)
        Me.pnlInputs.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Private WithEvents txtBandsPerOctave As LORDATIX.UI.Win.DxNumericTextBox
    Private WithEvents chkOctaveBands As DevExpress.XtraEditors.CheckEdit
    Private WithEvents txtFreqInterval As LORDATIX.UI.Win.DxNumericTextBox
    Private WithEvents chartResults As ucChart
    Private WithEvents bmPSD As DevExpress.XtraBars.BarManager
    Friend WithEvents barDockControlTop As DevExpress.XtraBars.BarDockControl
    Friend WithEvents barDockControlBottom As DevExpress.XtraBars.BarDockControl
    Friend WithEvents barDockControlLeft As DevExpress.XtraBars.BarDockControl
    Friend WithEvents barDockControlRight As DevExpress.XtraBars.BarDockControl
    Private WithEvents mnuNav As DevExpress.XtraBars.PopupMenu
    Private WithEvents ucProfiles As ProfileSelector
    Private WithEvents mnuNavElevationWL As DevExpress.XtraBars.BarButtonItem
    Private WithEvents mnuNavElevationWN As DevExpress.XtraBars.BarButtonItem
    Private WithEvents mnuNavSlopeWL As DevExpress.XtraBars.BarButtonItem
    Private WithEvents mnuNavSlopeWN As DevExpress.XtraBars.BarButtonItem
    Private WithEvents pnlInputs As DevExpress.XtraEditors.PanelControl
    Private WithEvents lblFreqInterval As DevExpress.XtraEditors.LabelControl
    Private WithEvents lblBandsPerOctave As DevExpress.XtraEditors.LabelControl


End Class
End Namespace
