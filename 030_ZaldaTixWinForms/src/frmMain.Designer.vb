Partial Public NotInheritable Class frmMain
    Inherits DevExpress.XtraBars.Ribbon.RibbonForm

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim GalleryItemGroup3 As DevExpress.XtraBars.Ribbon.GalleryItemGroup = New DevExpress.XtraBars.Ribbon.GalleryItemGroup()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmMain))
        Me.RibbonControl = New ZaldaTix.WinForms.RibbonControl2()
        Me.BarAndDockingController1 = New DevExpress.XtraBars.BarAndDockingController(Me.components)
        Me.btnViewer = New DevExpress.XtraBars.BarButtonItem()
        Me.btnEditor = New DevExpress.XtraBars.BarButtonItem()
        Me.btnAnalysis = New DevExpress.XtraBars.BarButtonItem()
        Me.btnSaveLogs = New DevExpress.XtraBars.BarButtonItem()
        Me.btnUsersGuide = New DevExpress.XtraBars.BarButtonItem()
        Me.btnRoadProfile = New DevExpress.XtraBars.BarButtonItem()
        Me.tbbSave = New DevExpress.XtraBars.BarButtonItem()
        Me.mnuSave = New DevExpress.XtraBars.PopupMenu(Me.components)
        Me.tbbSaveAs = New DevExpress.XtraBars.BarButtonItem()
        Me.mnuSaveExportFiles = New DevExpress.XtraBars.BarButtonItem()
        Me.tbbCloseProject = New DevExpress.XtraBars.BarButtonItem()
        Me.mnuEmail = New DevExpress.XtraBars.BarButtonItem()
        Me.tbbOptions = New DevExpress.XtraBars.BarButtonItem()
        Me.btnAbout = New DevExpress.XtraBars.BarButtonItem()
        Me.mnuRecentProjects = New DevExpress.XtraBars.BarSubItem()
        Me.lblStatusBarMessage = New DevExpress.XtraBars.BarStaticItem()
        Me.btnLeft = New DevExpress.XtraBars.BarButtonItem()
        Me.btnCenter = New DevExpress.XtraBars.BarButtonItem()
        Me.btnRight = New DevExpress.XtraBars.BarButtonItem()
        Me.btnAll = New DevExpress.XtraBars.BarButtonItem()
        Me.btnClear = New DevExpress.XtraBars.BarButtonItem()
        Me.btnAddFile = New DevExpress.XtraBars.BarButtonItem()
        Me.btnAnalysisList = New DevExpress.XtraBars.BarButtonItem()
        Me.ddAnalysisList = New DevExpress.XtraBars.Ribbon.GalleryDropDown(Me.components)
        Me.tbbShowEvents = New DevExpress.XtraBars.BarEditItem()
        Me.chkShowEvents = New DevExpress.XtraEditors.Repository.RepositoryItemCheckEdit()
        Me.tbbReport = New DevExpress.XtraBars.BarButtonItem()
        Me.tbbReportScreenshot = New DevExpress.XtraBars.BarButtonItem()
        Me.mnuReportExportExcel = New DevExpress.XtraBars.BarButtonItem()
        Me.mnuReportExportText = New DevExpress.XtraBars.BarButtonItem()
        Me.tbgProfileSelection = New DevExpress.XtraBars.BarButtonGroup()
        Me.tbgProfileSelectionTools = New DevExpress.XtraBars.BarButtonGroup()
        Me.tbbMileposts = New DevExpress.XtraBars.BarEditItem()
        Me.chkMileposts = New DevExpress.XtraEditors.Repository.RepositoryItemCheckEdit()
        Me.tbbUnits = New DevExpress.XtraBars.BarButtonItem()
        Me.mnuUnits = New DevExpress.XtraBars.PopupMenu(Me.components)
        Me.mnuUnitsLongLong = New DevExpress.XtraBars.BarButtonItem()
        Me.mnuUnitsLongShort = New DevExpress.XtraBars.BarButtonItem()
        Me.mnuUnitsShortLong = New DevExpress.XtraBars.BarButtonItem()
        Me.mnuUnitsShortShort = New DevExpress.XtraBars.BarButtonItem()
        Me.tbbResources = New DevExpress.XtraBars.BarSubItem()
        Me.btnReleaseNotes = New DevExpress.XtraBars.BarButtonItem()
        Me.mnuReportPDF = New DevExpress.XtraBars.BarButtonItem()
        Me.tbbTemplateFiles = New DevExpress.XtraBars.BarButtonItem()
        Me.tbbCloseProject2 = New DevExpress.XtraBars.BarButtonItem()
        Me.rpMain = New DevExpress.XtraBars.Ribbon.RibbonPage()
        Me.rpgMain = New DevExpress.XtraBars.Ribbon.RibbonPageGroup()
        Me.rpgView = New DevExpress.XtraBars.Ribbon.RibbonPageGroup()
        Me.rpgSelection = New DevExpress.XtraBars.Ribbon.RibbonPageGroup()
        Me.rpgDisplay = New DevExpress.XtraBars.Ribbon.RibbonPageGroup()
        Me.mnuAnalysisList = New DevExpress.XtraBars.PopupMenu(Me.components)
        Me.tmrAutoRecovery = New System.Windows.Forms.Timer(Me.components)
        Me.DefaultLookAndFeel1 = New DevExpress.LookAndFeel.DefaultLookAndFeel(Me.components)
        Me.pnlContent = New System.Windows.Forms.Panel()
        Me.ttController = New DevExpress.Utils.DefaultToolTipController(Me.components)
        CType(Me.RibbonControl, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.BarAndDockingController1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.mnuSave, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ddAnalysisList, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.chkShowEvents, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.chkMileposts, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.mnuUnits, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.mnuAnalysisList, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'RibbonControl
        '
        Me.RibbonControl.AllowMinimizeRibbon = False
        Me.RibbonControl.AllowTrimPageText = False
        Me.RibbonControl.ApplicationButtonText = Nothing
        Me.RibbonControl.Controller = Me.BarAndDockingController1
        Me.RibbonControl.ExpandCollapseItem.Id = 0
        Me.RibbonControl.ExpandCollapseItem.Name = ""
        Me.RibbonControl.GalleryAnimationLength = 0
        Me.RibbonControl.ItemAnimationLength = 0
        Me.RibbonControl.Items.AddRange(New DevExpress.XtraBars.BarItem() {Me.RibbonControl.ExpandCollapseItem, Me.btnViewer, Me.btnEditor, Me.btnAnalysis, Me.btnSaveLogs, Me.btnUsersGuide, Me.btnRoadProfile, Me.tbbSave, Me.tbbCloseProject, Me.mnuEmail, Me.tbbOptions, Me.btnAbout, Me.mnuRecentProjects, Me.lblStatusBarMessage, Me.btnLeft, Me.btnCenter, Me.btnRight, Me.btnAll, Me.btnClear, Me.btnAddFile, Me.btnAnalysisList, Me.tbbShowEvents, Me.tbbReport, Me.tbbReportScreenshot, Me.mnuReportExportExcel, Me.mnuReportExportText, Me.tbgProfileSelection, Me.tbgProfileSelectionTools, Me.tbbMileposts, Me.tbbUnits, Me.mnuUnitsLongLong, Me.mnuUnitsLongShort, Me.mnuUnitsShortLong, Me.mnuUnitsShortShort, Me.tbbResources, Me.mnuReportPDF, Me.tbbSaveAs, Me.btnReleaseNotes, Me.mnuSaveExportFiles, Me.tbbTemplateFiles, Me.tbbCloseProject2})
        Me.RibbonControl.Location = New System.Drawing.Point(0, 0)
        Me.RibbonControl.MaxItemId = 110
        Me.RibbonControl.Name = "RibbonControl"
        Me.RibbonControl.Pages.AddRange(New DevExpress.XtraBars.Ribbon.RibbonPage() {Me.rpMain})
        Me.RibbonControl.RepositoryItems.AddRange(New DevExpress.XtraEditors.Repository.RepositoryItem() {Me.chkShowEvents, Me.chkMileposts})
        Me.RibbonControl.RibbonStyle = DevExpress.XtraBars.Ribbon.RibbonControlStyle.Office2010
        Me.RibbonControl.ShowApplicationButton = DevExpress.Utils.DefaultBoolean.[False]
        Me.RibbonControl.ShowPageHeadersMode = DevExpress.XtraBars.Ribbon.ShowPageHeadersMode.Show
        Me.RibbonControl.ShowToolbarCustomizeItem = False
        Me.RibbonControl.Size = New System.Drawing.Size(918, 123)
        Me.RibbonControl.Toolbar.ItemLinks.Add(Me.tbbReportScreenshot)
        Me.RibbonControl.Toolbar.ItemLinks.Add(Me.tbbOptions)
        Me.RibbonControl.Toolbar.ItemLinks.Add(Me.tbbTemplateFiles)
        Me.RibbonControl.Toolbar.ItemLinks.Add(Me.tbbResources)
        Me.RibbonControl.Toolbar.ShowCustomizeItem = False
        Me.RibbonControl.ToolbarLocation = DevExpress.XtraBars.Ribbon.RibbonQuickAccessToolbarLocation.Above
        Me.RibbonControl.TransparentEditors = True
        '
        'BarAndDockingController1
        '
        '
        'btnViewer
        '
        Me.btnViewer.ButtonStyle = DevExpress.XtraBars.BarButtonStyle.Check
        Me.btnViewer.Caption = "btnViewer"
        Me.btnViewer.GroupIndex = 1
        Me.btnViewer.Id = 1
        Me.btnViewer.Name = "btnViewer"
        Me.btnViewer.RibbonStyle = DevExpress.XtraBars.Ribbon.RibbonItemStyles.Large
        '
        'btnEditor
        '
        Me.btnEditor.ButtonStyle = DevExpress.XtraBars.BarButtonStyle.Check
        Me.btnEditor.Caption = "btnEditor"
        Me.btnEditor.GroupIndex = 1
        Me.btnEditor.Id = 2
        Me.btnEditor.Name = "btnEditor"
        Me.btnEditor.RibbonStyle = DevExpress.XtraBars.Ribbon.RibbonItemStyles.Large
        '
        'btnAnalysis
        '
        Me.btnAnalysis.ButtonStyle = DevExpress.XtraBars.BarButtonStyle.Check
        Me.btnAnalysis.Caption = "btnAnalysis"
        Me.btnAnalysis.GroupIndex = 1
        Me.btnAnalysis.Id = 3
        Me.btnAnalysis.Name = "btnAnalysis"
        Me.btnAnalysis.RibbonStyle = DevExpress.XtraBars.Ribbon.RibbonItemStyles.Large
        '
        'btnSaveLogs
        '
        Me.btnSaveLogs.Caption = "btnSaveLogs"
        Me.btnSaveLogs.Id = 5
        Me.btnSaveLogs.Name = "btnSaveLogs"
        '
        'btnUsersGuide
        '
        Me.btnUsersGuide.Caption = "btnUsersGuide"
        Me.btnUsersGuide.Id = 6
        Me.btnUsersGuide.Name = "btnUsersGuide"
        '
        'btnRoadProfile
        '
        Me.btnRoadProfile.Caption = "btnRoadProfile"
        Me.btnRoadProfile.Id = 16
        Me.btnRoadProfile.Name = "btnRoadProfile"
        '
        'tbbSave
        '
        Me.tbbSave.ButtonStyle = DevExpress.XtraBars.BarButtonStyle.DropDown
        Me.tbbSave.Caption = "tbbSave"
        Me.tbbSave.DropDownControl = Me.mnuSave
        Me.tbbSave.Id = 20
        Me.tbbSave.ItemShortcut = New DevExpress.XtraBars.BarShortcut((System.Windows.Forms.Keys.Control Or System.Windows.Forms.Keys.S))
        Me.tbbSave.Name = "tbbSave"
        Me.tbbSave.RibbonStyle = DevExpress.XtraBars.Ribbon.RibbonItemStyles.Large
        '
        'mnuSave
        '
        Me.mnuSave.ItemLinks.Add(Me.tbbSaveAs)
        Me.mnuSave.ItemLinks.Add(Me.mnuSaveExportFiles)
        Me.mnuSave.Name = "mnuSave"
        Me.mnuSave.Ribbon = Me.RibbonControl
        '
        'tbbSaveAs
        '
        Me.tbbSaveAs.Caption = "tbbSaveAs"
        Me.tbbSaveAs.Id = 105
        Me.tbbSaveAs.Name = "tbbSaveAs"
        '
        'mnuSaveExportFiles
        '
        Me.mnuSaveExportFiles.Caption = "mnuSaveExportFiles"
        Me.mnuSaveExportFiles.Id = 107
        Me.mnuSaveExportFiles.Name = "mnuSaveExportFiles"
        '
        'tbbCloseProject
        '
        Me.tbbCloseProject.Caption = "tbbCloseProject"
        Me.tbbCloseProject.Id = 22
        Me.tbbCloseProject.ItemShortcut = New DevExpress.XtraBars.BarShortcut((System.Windows.Forms.Keys.Control Or System.Windows.Forms.Keys.F4))
        Me.tbbCloseProject.Name = "tbbCloseProject"
        Me.tbbCloseProject.RibbonStyle = DevExpress.XtraBars.Ribbon.RibbonItemStyles.Large
        '
        'mnuEmail
        '
        Me.mnuEmail.Caption = "mnuEmail"
        Me.mnuEmail.Id = 24
        Me.mnuEmail.Name = "mnuEmail"
        Me.mnuEmail.Visibility = DevExpress.XtraBars.BarItemVisibility.Never
        '
        'tbbOptions
        '
        Me.tbbOptions.Glyph = My.Resources.Options_16
        Me.tbbOptions.Id = 25
        Me.tbbOptions.ItemShortcut = New DevExpress.XtraBars.BarShortcut((System.Windows.Forms.Keys.Control Or System.Windows.Forms.Keys.T))
        Me.tbbOptions.Name = "tbbOptions"
        '
        'btnAbout
        '
        Me.btnAbout.Caption = "btnAbout"
        Me.btnAbout.Id = 28
        Me.btnAbout.Name = "btnAbout"
        '
        'mnuRecentProjects
        '
        Me.mnuRecentProjects.Caption = "mnuRecentProjects"
        Me.mnuRecentProjects.Id = 30
        Me.mnuRecentProjects.MenuDrawMode = DevExpress.XtraBars.MenuDrawMode.LargeImagesText
        Me.mnuRecentProjects.Name = "mnuRecentProjects"
        '
        'lblStatusBarMessage
        '
        Me.lblStatusBarMessage.Id = 36
        Me.lblStatusBarMessage.Name = "lblStatusBarMessage"
        Me.lblStatusBarMessage.TextAlignment = System.Drawing.StringAlignment.Near
        '
        'btnLeft
        '
        Me.btnLeft.Glyph = My.Resources.Left_16x16
        Me.btnLeft.GroupIndex = 2
        Me.btnLeft.Id = 39
        Me.btnLeft.Name = "btnLeft"
        '
        'btnCenter
        '
        Me.btnCenter.Glyph = My.Resources.Center_16x16
        Me.btnCenter.GroupIndex = 2
        Me.btnCenter.Id = 40
        Me.btnCenter.Name = "btnCenter"
        '
        'btnRight
        '
        Me.btnRight.Glyph = My.Resources.Right_16x16
        Me.btnRight.GroupIndex = 2
        Me.btnRight.Id = 41
        Me.btnRight.Name = "btnRight"
        '
        'btnAll
        '
        Me.btnAll.Glyph = My.Resources.SelectAll_16x16
        Me.btnAll.GroupIndex = 2
        Me.btnAll.Id = 42
        Me.btnAll.Name = "btnAll"
        '
        'btnClear
        '
        Me.btnClear.Glyph = My.Resources.Clear_16x16
        Me.btnClear.Id = 43
        Me.btnClear.Name = "btnClear"
        '
        'btnAddFile
        '
        Me.btnAddFile.Caption = "btnAddFile"
        Me.btnAddFile.Id = 72
        Me.btnAddFile.Name = "btnAddFile"
        '
        'btnAnalysisList
        '
        Me.btnAnalysisList.ActAsDropDown = True
        Me.btnAnalysisList.ButtonStyle = DevExpress.XtraBars.BarButtonStyle.DropDown
        Me.btnAnalysisList.Caption = "btnAnalysisList"
        Me.btnAnalysisList.DropDownControl = Me.ddAnalysisList
        Me.btnAnalysisList.Id = 79
        Me.btnAnalysisList.Name = "btnAnalysisList"
        Me.btnAnalysisList.RibbonStyle = DevExpress.XtraBars.Ribbon.RibbonItemStyles.Large
        '
        'ddAnalysisList
        '
        Me.ddAnalysisList.Gallery.AllowFilter = False
        Me.ddAnalysisList.Gallery.Appearance.ItemCaptionAppearance.Hovered.Options.UseTextOptions = True
        Me.ddAnalysisList.Gallery.Appearance.ItemCaptionAppearance.Hovered.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Near
        Me.ddAnalysisList.Gallery.Appearance.ItemCaptionAppearance.Hovered.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.ddAnalysisList.Gallery.Appearance.ItemCaptionAppearance.Normal.Options.UseTextOptions = True
        Me.ddAnalysisList.Gallery.Appearance.ItemCaptionAppearance.Normal.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Near
        Me.ddAnalysisList.Gallery.Appearance.ItemCaptionAppearance.Normal.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.ddAnalysisList.Gallery.Appearance.ItemCaptionAppearance.Pressed.Options.UseTextOptions = True
        Me.ddAnalysisList.Gallery.Appearance.ItemCaptionAppearance.Pressed.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Near
        Me.ddAnalysisList.Gallery.Appearance.ItemCaptionAppearance.Pressed.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.ddAnalysisList.Gallery.CheckDrawMode = DevExpress.XtraBars.Ribbon.Gallery.CheckDrawMode.OnlyImage
        Me.ddAnalysisList.Gallery.ColumnCount = 1
        Me.ddAnalysisList.Gallery.DrawImageBackground = False
        GalleryItemGroup3.Caption = "Group3"
        Me.ddAnalysisList.Gallery.Groups.AddRange(New DevExpress.XtraBars.Ribbon.GalleryItemGroup() {GalleryItemGroup3})
        Me.ddAnalysisList.Gallery.ImageSize = New System.Drawing.Size(32, 32)
        Me.ddAnalysisList.Gallery.ItemCheckMode = DevExpress.XtraBars.Ribbon.Gallery.ItemCheckMode.SingleRadio
        Me.ddAnalysisList.Gallery.ItemImageLocation = DevExpress.Utils.Locations.Left
        Me.ddAnalysisList.Gallery.RowCount = 10
        Me.ddAnalysisList.Gallery.ShowGroupCaption = False
        Me.ddAnalysisList.Gallery.ShowItemText = True
        Me.ddAnalysisList.Gallery.ShowScrollBar = DevExpress.XtraBars.Ribbon.Gallery.ShowScrollBar.Show
        Me.ddAnalysisList.MenuDrawMode = DevExpress.XtraBars.MenuDrawMode.LargeImagesText
        Me.ddAnalysisList.Name = "ddAnalysisList"
        Me.ddAnalysisList.Ribbon = Me.RibbonControl
        '
        'tbbShowEvents
        '
        Me.tbbShowEvents.Edit = Me.chkShowEvents
        Me.tbbShowEvents.EditValue = CType(False, Object)
        Me.tbbShowEvents.Id = 82
        Me.tbbShowEvents.Name = "tbbShowEvents"
        Me.tbbShowEvents.Width = 110
        '
        'chkShowEvents
        '
        Me.chkShowEvents.AutoHeight = False
        Me.chkShowEvents.Caption = "chkShowEvents"
        Me.chkShowEvents.Name = "chkShowEvents"
        Me.chkShowEvents.UseParentBackground = True
        '
        'tbbReport
        '
        Me.tbbReport.Caption = "tbbReport"
        Me.tbbReport.Id = 84
        Me.tbbReport.Name = "tbbReport"
        Me.tbbReport.RibbonStyle = DevExpress.XtraBars.Ribbon.RibbonItemStyles.Large
        '
        'tbbReportScreenshot
        '
        Me.tbbReportScreenshot.Glyph = My.Resources.Screenshot_16
        Me.tbbReportScreenshot.Id = 85
        Me.tbbReportScreenshot.Name = "tbbReportScreenshot"
        Me.tbbReportScreenshot.RibbonStyle = DevExpress.XtraBars.Ribbon.RibbonItemStyles.SmallWithText
        '
        'mnuReportExportExcel
        '
        Me.mnuReportExportExcel.Caption = "mnuReportExportExcel"
        Me.mnuReportExportExcel.Id = 87
        Me.mnuReportExportExcel.Name = "mnuReportExportExcel"
        '
        'mnuReportExportText
        '
        Me.mnuReportExportText.Caption = "mnuReportExportText"
        Me.mnuReportExportText.Id = 88
        Me.mnuReportExportText.Name = "mnuReportExportText"
        '
        'tbgProfileSelection
        '
        Me.tbgProfileSelection.Alignment = DevExpress.XtraBars.BarItemLinkAlignment.Left
        Me.tbgProfileSelection.Caption = "tbgProfileSelection"
        Me.tbgProfileSelection.Id = 89
        Me.tbgProfileSelection.ItemLinks.Add(Me.btnLeft, "PL")
        Me.tbgProfileSelection.ItemLinks.Add(Me.btnCenter, "PC")
        Me.tbgProfileSelection.ItemLinks.Add(Me.btnRight, "PR")
        Me.tbgProfileSelection.Name = "tbgProfileSelection"
        '
        'tbgProfileSelectionTools
        '
        Me.tbgProfileSelectionTools.Alignment = DevExpress.XtraBars.BarItemLinkAlignment.Left
        Me.tbgProfileSelectionTools.Caption = "tbgProfileSelectionTools"
        Me.tbgProfileSelectionTools.Id = 90
        Me.tbgProfileSelectionTools.ItemLinks.Add(Me.btnAll, "PA")
        Me.tbgProfileSelectionTools.ItemLinks.Add(Me.btnClear, "PC")
        Me.tbgProfileSelectionTools.Name = "tbgProfileSelectionTools"
        '
        'tbbMileposts
        '
        Me.tbbMileposts.Edit = Me.chkMileposts
        Me.tbbMileposts.EditValue = CType(False, Object)
        Me.tbbMileposts.Id = 95
        Me.tbbMileposts.Name = "tbbMileposts"
        Me.tbbMileposts.Width = 110
        '
        'chkMileposts
        '
        Me.chkMileposts.AutoHeight = False
        Me.chkMileposts.Caption = "chkMileposts"
        Me.chkMileposts.Name = "chkMileposts"
        Me.chkMileposts.UseParentBackground = True
        '
        'tbbUnits
        '
        Me.tbbUnits.ActAsDropDown = True
        Me.tbbUnits.ButtonStyle = DevExpress.XtraBars.BarButtonStyle.DropDown
        Me.tbbUnits.Caption = "tbbUnits"
        Me.tbbUnits.DropDownControl = Me.mnuUnits
        Me.tbbUnits.Id = 97
        Me.tbbUnits.Name = "tbbUnits"
        '
        'mnuUnits
        '
        Me.mnuUnits.ItemLinks.Add(Me.mnuUnitsLongLong)
        Me.mnuUnits.ItemLinks.Add(Me.mnuUnitsLongShort)
        Me.mnuUnits.ItemLinks.Add(Me.mnuUnitsShortLong, True)
        Me.mnuUnits.ItemLinks.Add(Me.mnuUnitsShortShort)
        Me.mnuUnits.MenuCaption = "Distance / Elevation"
        Me.mnuUnits.Name = "mnuUnits"
        Me.mnuUnits.Ribbon = Me.RibbonControl
        Me.mnuUnits.ShowCaption = True
        '
        'mnuUnitsLongLong
        '
        Me.mnuUnitsLongLong.ButtonStyle = DevExpress.XtraBars.BarButtonStyle.Check
        Me.mnuUnitsLongLong.Caption = "mnuUnitsLongLong"
        Me.mnuUnitsLongLong.GroupIndex = 3
        Me.mnuUnitsLongLong.Id = 98
        Me.mnuUnitsLongLong.Name = "mnuUnitsLongLong"
        '
        'mnuUnitsLongShort
        '
        Me.mnuUnitsLongShort.ButtonStyle = DevExpress.XtraBars.BarButtonStyle.Check
        Me.mnuUnitsLongShort.Caption = "mnuUnitsLongShort"
        Me.mnuUnitsLongShort.GroupIndex = 3
        Me.mnuUnitsLongShort.Id = 99
        Me.mnuUnitsLongShort.Name = "mnuUnitsLongShort"
        '
        'mnuUnitsShortLong
        '
        Me.mnuUnitsShortLong.ButtonStyle = DevExpress.XtraBars.BarButtonStyle.Check
        Me.mnuUnitsShortLong.Caption = "mnuUnitsShortLong"
        Me.mnuUnitsShortLong.GroupIndex = 3
        Me.mnuUnitsShortLong.Id = 100
        Me.mnuUnitsShortLong.Name = "mnuUnitsShortLong"
        '
        'mnuUnitsShortShort
        '
        Me.mnuUnitsShortShort.ButtonStyle = DevExpress.XtraBars.BarButtonStyle.Check
        Me.mnuUnitsShortShort.Caption = "mnuUnitsShortShort"
        Me.mnuUnitsShortShort.GroupIndex = 3
        Me.mnuUnitsShortShort.Id = 101
        Me.mnuUnitsShortShort.Name = "mnuUnitsShortShort"
        '
        'tbbResources
        '
        Me.tbbResources.Glyph = My.Resources.HelpUsersGuide_16
        Me.tbbResources.Id = 103
        Me.tbbResources.LinksPersistInfo.AddRange(New DevExpress.XtraBars.LinkPersistInfo() {New DevExpress.XtraBars.LinkPersistInfo(Me.btnSaveLogs), New DevExpress.XtraBars.LinkPersistInfo(Me.btnUsersGuide), New DevExpress.XtraBars.LinkPersistInfo(Me.btnReleaseNotes), New DevExpress.XtraBars.LinkPersistInfo(Me.btnRoadProfile), New DevExpress.XtraBars.LinkPersistInfo(Me.btnAbout)})
        Me.tbbResources.MenuDrawMode = DevExpress.XtraBars.MenuDrawMode.LargeImagesText
        Me.tbbResources.Name = "tbbResources"
        Me.tbbResources.RibbonStyle = DevExpress.XtraBars.Ribbon.RibbonItemStyles.SmallWithText
        '
        'btnReleaseNotes
        '
        Me.btnReleaseNotes.Caption = "btnReleaseNotes"
        Me.btnReleaseNotes.Id = 106
        Me.btnReleaseNotes.Name = "btnReleaseNotes"
        '
        'mnuReportPDF
        '
        Me.mnuReportPDF.Caption = "mnuReportPDF"
        Me.mnuReportPDF.Id = 104
        Me.mnuReportPDF.Name = "mnuReportPDF"
        '
        'tbbTemplateFiles
        '
        Me.tbbTemplateFiles.Glyph = My.Resources.Templates_16
        Me.tbbTemplateFiles.Id = 108
        Me.tbbTemplateFiles.Name = "tbbTemplateFiles"
        '
        'tbbCloseProject2
        '
        Me.tbbCloseProject2.Caption = "tbbCloseProject2"
        Me.tbbCloseProject2.Id = 109
        Me.tbbCloseProject2.ItemShortcut = New DevExpress.XtraBars.BarShortcut((System.Windows.Forms.Keys.Control Or System.Windows.Forms.Keys.W))
        Me.tbbCloseProject2.Name = "tbbCloseProject2"
        '
        'rpMain
        '
        Me.rpMain.Groups.AddRange(New DevExpress.XtraBars.Ribbon.RibbonPageGroup() {Me.rpgMain, Me.rpgView, Me.rpgSelection, Me.rpgDisplay})
        Me.rpMain.KeyTip = "Z"
        Me.rpMain.Name = "rpMain"
        Me.rpMain.Text = "rpMain"
        '
        'rpgMain
        '
        Me.rpgMain.AllowMinimize = False
        Me.rpgMain.ItemLinks.Add(Me.tbbCloseProject)
        Me.rpgMain.ItemLinks.Add(Me.btnAddFile)
        Me.rpgMain.ItemLinks.Add(Me.tbbSave)
        Me.rpgMain.ItemLinks.Add(Me.tbbReport)
        Me.rpgMain.Name = "rpgMain"
        Me.rpgMain.ShowCaptionButton = False
        Me.rpgMain.Text = "rpgMain"
        '
        'rpgView
        '
        Me.rpgView.AllowMinimize = False
        Me.rpgView.ItemLinks.Add(Me.btnViewer, "V")
        Me.rpgView.ItemLinks.Add(Me.btnEditor, "E")
        Me.rpgView.ItemLinks.Add(Me.btnAnalysis, False, "", "", True)
        Me.rpgView.ItemLinks.Add(Me.btnAnalysisList, True)
        Me.rpgView.Name = "rpgView"
        Me.rpgView.ShowCaptionButton = False
        Me.rpgView.Text = "rpgView"
        '
        'rpgSelection
        '
        Me.rpgSelection.AllowMinimize = False
        Me.rpgSelection.AllowTextClipping = False
        Me.rpgSelection.ItemLinks.Add(Me.tbgProfileSelection, True)
        Me.rpgSelection.ItemLinks.Add(Me.tbgProfileSelectionTools)
        Me.rpgSelection.KeyTip = "Z1"
        Me.rpgSelection.Name = "rpgSelection"
        Me.rpgSelection.ShowCaptionButton = False
        Me.rpgSelection.Text = "rpgSelection"
        '
        'rpgDisplay
        '
        Me.rpgDisplay.AllowMinimize = False
        Me.rpgDisplay.AllowTextClipping = False
        Me.rpgDisplay.ItemLinks.Add(Me.tbbShowEvents, True, "T")
        Me.rpgDisplay.ItemLinks.Add(Me.tbbMileposts, "M")
        Me.rpgDisplay.ItemLinks.Add(Me.tbbUnits, "U")
        Me.rpgDisplay.KeyTip = "Z2"
        Me.rpgDisplay.Name = "rpgDisplay"
        Me.rpgDisplay.ShowCaptionButton = False
        Me.rpgDisplay.Text = "rpgDisplay"
        '
        'mnuAnalysisList
        '
        Me.mnuAnalysisList.MenuDrawMode = DevExpress.XtraBars.MenuDrawMode.LargeImagesText
        Me.mnuAnalysisList.Name = "mnuAnalysisList"
        Me.mnuAnalysisList.Ribbon = Me.RibbonControl
        '
        'tmrAutoRecovery
        '
        Me.tmrAutoRecovery.Interval = 180000
        '
        'pnlContent
        '
        Me.ttController.SetAllowHtmlText(Me.pnlContent, DevExpress.Utils.DefaultBoolean.[Default])
        Me.pnlContent.Dock = System.Windows.Forms.DockStyle.Fill
        Me.pnlContent.Location = New System.Drawing.Point(0, 123)
        Me.pnlContent.Name = "pnlContent"
        Me.pnlContent.Padding = New System.Windows.Forms.Padding(1)
        Me.pnlContent.Size = New System.Drawing.Size(918, 394)
        Me.pnlContent.TabIndex = 0
        '
        'ttController
        '
        '
        'frmMain
        '
        Me.AllowFormGlass = DevExpress.Utils.DefaultBoolean.[False]
        Me.ttController.SetAllowHtmlText(Me, DevExpress.Utils.DefaultBoolean.[Default])
        Me.Appearance.BackColor = System.Drawing.Color.White
        Me.Appearance.Options.UseBackColor = True
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None
        Me.ClientSize = New System.Drawing.Size(918, 517)
        Me.Controls.Add(Me.pnlContent)
        Me.Controls.Add(Me.RibbonControl)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Name = csName
        Me.Ribbon = Me.RibbonControl
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        CType(Me.RibbonControl, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.BarAndDockingController1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.mnuSave, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ddAnalysisList, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.chkShowEvents, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.chkMileposts, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.mnuUnits, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.mnuAnalysisList, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub


End Class
