Imports System.ComponentModel
Imports System.Globalization
Imports System.Diagnostics.CodeAnalysis
Imports System.Windows.Markup
Imports DevExpress.LookAndFeel
Imports DevExpress.Utils
Imports DevExpress.XtraBars.Ribbon
Imports DevExpress.XtraWizard
Imports ZaldaTix.Common

Imports LORDATIX.Profiles
Imports LORDATIX.Profiles.IO.ReaderWriter
Imports LORDATIX.Common.Enumerations

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Public NotInheritable Class frmMain
  Inherits DevExpress.XtraBars.Ribbon.RibbonForm

  'Required by the Windows Form Designer
  Private components As System.ComponentModel.IContainer

  ''' <summary>
  ''' Friend WithEvents lets handlers bind through Handles clauses; assigning a new instance to one
  ''' of these fields detaches those handlers from the old object and attaches them to the new one.
  ''' </summary>
  Friend WithEvents RibbonControl As RibbonControl2
  Friend WithEvents btnViewer As DevExpress.XtraBars.BarButtonItem
  Friend WithEvents rpgView As DevExpress.XtraBars.Ribbon.RibbonPageGroup
  Friend WithEvents btnEditor As DevExpress.XtraBars.BarButtonItem
  Friend WithEvents btnAnalysis As DevExpress.XtraBars.BarButtonItem
  Friend WithEvents rpMain As DevExpress.XtraBars.Ribbon.RibbonPage
  Friend WithEvents tbbSave As DevExpress.XtraBars.BarButtonItem
  Friend WithEvents tbbCloseProject As DevExpress.XtraBars.BarButtonItem
  Friend WithEvents mnuEmail As DevExpress.XtraBars.BarButtonItem
  Friend WithEvents tbbOptions As DevExpress.XtraBars.BarButtonItem
  Friend WithEvents mnuRecentProjects As DevExpress.XtraBars.BarSubItem
  Friend WithEvents btnSaveLogs As DevExpress.XtraBars.BarButtonItem
  ''' <summary>
  ''' A Windows Forms timer raises Tick on the UI thread, so its handler can touch controls directly
  ''' but holds up the window for as long as it runs.
  ''' </summary>
  Friend WithEvents tmrAutoRecovery As System.Windows.Forms.Timer
  Friend WithEvents btnLeft As DevExpress.XtraBars.BarButtonItem
  Friend WithEvents btnCenter As DevExpress.XtraBars.BarButtonItem
  Friend WithEvents btnAll As DevExpress.XtraBars.BarButtonItem
  Friend WithEvents btnClear As DevExpress.XtraBars.BarButtonItem
  Friend WithEvents rpgSelection As DevExpress.XtraBars.Ribbon.RibbonPageGroup
  Friend WithEvents btnUsersGuide As DevExpress.XtraBars.BarButtonItem
  Friend WithEvents btnRoadProfile As DevExpress.XtraBars.BarButtonItem
  Friend WithEvents btnAbout As DevExpress.XtraBars.BarButtonItem
  Friend WithEvents rpgDisplay As DevExpress.XtraBars.Ribbon.RibbonPageGroup
  Friend WithEvents lblStatusBarMessage As DevExpress.XtraBars.BarStaticItem
  Friend WithEvents btnAddFile As DevExpress.XtraBars.BarButtonItem
  Friend WithEvents btnAnalysisList As DevExpress.XtraBars.BarButtonItem
  Friend WithEvents mnuAnalysisList As DevExpress.XtraBars.PopupMenu
  Friend WithEvents tbbShowEvents As DevExpress.XtraBars.BarEditItem
  Friend WithEvents chkShowEvents As DevExpress.XtraEditors.Repository.RepositoryItemCheckEdit
  Friend WithEvents tbbReport As DevExpress.XtraBars.BarButtonItem
  Friend WithEvents tbbReportScreenshot As DevExpress.XtraBars.BarButtonItem
  Friend WithEvents mnuReportExportExcel As DevExpress.XtraBars.BarButtonItem
  Friend WithEvents mnuReportExportText As DevExpress.XtraBars.BarButtonItem
  Friend WithEvents tbgProfileSelection As DevExpress.XtraBars.BarButtonGroup
  Friend WithEvents btnRight As DevExpress.XtraBars.BarButtonItem
  Friend WithEvents tbgProfileSelectionTools As DevExpress.XtraBars.BarButtonGroup
  Friend WithEvents tbbMileposts As DevExpress.XtraBars.BarEditItem
  Friend WithEvents chkMileposts As DevExpress.XtraEditors.Repository.RepositoryItemCheckEdit
  Friend WithEvents tbbUnits As DevExpress.XtraBars.BarButtonItem
  Friend WithEvents mnuUnits As DevExpress.XtraBars.PopupMenu
  Friend WithEvents mnuUnitsLongLong As DevExpress.XtraBars.BarButtonItem
  Friend WithEvents mnuUnitsLongShort As DevExpress.XtraBars.BarButtonItem
  Friend WithEvents mnuUnitsShortLong As DevExpress.XtraBars.BarButtonItem
  Friend WithEvents mnuUnitsShortShort As DevExpress.XtraBars.BarButtonItem
  Friend WithEvents BarAndDockingController1 As DevExpress.XtraBars.BarAndDockingController

  ''' <summary>
  ''' Literal copy of the class name; renaming the class does not update it.
  ''' </summary>
  Private Const csName As String = "frmMain"

  Private _hasUnhandledException As Boolean
  ''' <summary>
  ''' Boolean fields start False, so this reads as not ready until code sets it.
  ''' </summary>
  Private mbReady As Boolean
  Private mbResizing As Boolean
  Private _autoRecoverySaveTask As System.Threading.Tasks.Task
  ''' <summary>
  ''' ReadOnly fields can be set only in a declaration or a constructor, so these three keep the
  ''' same instance for the whole life of the form.
  ''' </summary>
  Private ReadOnly _dataFileProcessor As DataFileProcessor
  Private ReadOnly _viewFactory As WinForms.ViewFactory
  Private ReadOnly _fileExportFactory As WinForms.FileExportFactory
  Private _CurrentWorkspace As Common.Workspace

  ''' <summary>
  ''' WPF allows only one Application object per AppDomain, and constructing a second one throws, so
  ''' this single reference has to be reused rather than replaced. Typed Object so that the form
  ''' loads where WPF cannot (Mono); it then stays Nothing.
  ''' </summary>
  Private _WPFApplication As Object
  Private _IsCloseReasonException As Boolean

  Public Sub New(ByVal aDataFileProcessor As DataFileProcessor,
                 ByVal aViewFactory As WinForms.ViewFactory,
                 ByVal aFileExportFactory As WinForms.FileExportFactory,
                 ByVal aWorkspace As Common.Workspace)

    ' This call is required by the designer.
    InitializeComponent()

    _dataFileProcessor = aDataFileProcessor
    _viewFactory = aViewFactory
    _fileExportFactory = aFileExportFactory
    _CurrentWorkspace = aWorkspace

    ' The WPF windows opened from this form need the WPF application object. Where WPF cannot load
    ' (Mono), there is none and the WPF parts are skipped.
    If Wpf.WpfHost.IsAvailable Then _WPFApplication = CreateWPFApplication()

    ' Connect the handlers that have no Handles clause.
    AddHandler Load, AddressOf frmMain_Load
    AddHandler Shown, AddressOf frmMain_Shown
    AddHandler FormClosing, AddressOf frmMain_FormClosing
    AddHandler FormClosed, AddressOf frmMain_FormClosed
    AddHandler ResizeBegin, AddressOf frmMain_ResizeBegin
    AddHandler ResizeEnd, AddressOf frmMain_ResizeEnd
    AddHandler ttController.DefaultController.GetActiveObjectInfo, AddressOf ttController_GetActiveObjectInfo
    AddHandler RibbonControl.Manager.HighlightedLinkChanged, AddressOf BarManager_HighlightedLinkChanged
    AddHandler RibbonControl.ShowCustomizationMenu, AddressOf RibbonControl_ShowCustomizationMenu
    AddHandler btnViewer.DownChanged, AddressOf btnViewer_DownChanged
    AddHandler btnEditor.DownChanged, AddressOf btnEditor_DownChanged
    AddHandler btnAnalysis.DownChanged, AddressOf btnAnalysis_DownChanged
    AddHandler chkShowEvents.EditValueChanged, AddressOf chkShowEvents_EditValueChanged
    AddHandler chkMileposts.EditValueChanged, AddressOf chkMileposts_EditValueChanged
    AddHandler mnuUnits.BeforePopup, AddressOf mnuUnits_BeforePopup
    AddHandler mnuUnitsLongLong.DownChanged, AddressOf mnuUnitsLongLong_DownChanged
    AddHandler mnuUnitsLongShort.DownChanged, AddressOf mnuUnitsLongShort_DownChanged
    AddHandler mnuUnitsShortLong.DownChanged, AddressOf mnuUnitsShortLong_DownChanged
    AddHandler mnuUnitsShortShort.DownChanged, AddressOf mnuUnitsShortShort_DownChanged
    AddHandler btnAbout.ItemClick, AddressOf btnAbout_ItemClick
    AddHandler btnRoadProfile.ItemClick, AddressOf btnRoadProfile_ItemClick
    AddHandler btnUsersGuide.ItemClick, AddressOf btnUsersGuide_ItemClick
    AddHandler tbbReportScreenshot.ItemClick, AddressOf tbbReportScreenshot_ItemClick
    AddHandler tbbOptions.ItemClick, AddressOf mnuOptions_ItemClick
    AddHandler btnLeft.ItemClick, AddressOf btnLeft_ItemClick
    AddHandler btnRight.ItemClick, AddressOf btnRight_ItemClick
    AddHandler btnCenter.ItemClick, AddressOf btnCenter_ItemClick
    AddHandler btnAll.ItemClick, AddressOf btnAll_ItemClick
    AddHandler btnClear.ItemClick, AddressOf btnClear_ItemClick
    AddHandler tbbReport.ItemClick, AddressOf tbbReport_ItemClick
    AddHandler btnAddFile.ItemClick, AddressOf btnAddFile_ItemClick
    AddHandler tbbCloseProject.ItemClick, AddressOf tbbCloseProject_ItemClick
    ' The second close item (Ctrl+W) and the report export items do the work of the close and
    ' report buttons.
    AddHandler tbbCloseProject2.ItemClick, AddressOf tbbCloseProject_ItemClick
    AddHandler mnuReportExportExcel.ItemClick, AddressOf tbbReport_ItemClick
    AddHandler mnuReportExportText.ItemClick, AddressOf tbbReport_ItemClick
    AddHandler mnuReportPDF.ItemClick, AddressOf tbbReport_ItemClick
    AddHandler tbbSave.ItemClick, AddressOf tbbSave_ItemClick
    AddHandler tmrAutoRecovery.Tick, AddressOf tmrAutoRecovery_Tick
    AddHandler aWorkspace.OptionChanged, AddressOf Workspace_OptionChanged
    AddHandler aWorkspace.ProjectLoaded, AddressOf Workspace_ProjectLoaded
    AddHandler aWorkspace.ProjectSaved, AddressOf Workspace_ProjectSaved

    ' Load the last saved location. Bounds with no size, or left or above the screen, fall back to
    ' centering.
    Dim loBounds As Rectangle = Common.Workspace.Options.WindowBounds
    If loBounds.Width = 0 OrElse loBounds.Height = 0 OrElse loBounds.Left < 0 OrElse loBounds.Top < 0 Then
      StartPosition = FormStartPosition.CenterScreen
    Else
      StartPosition = FormStartPosition.Manual
      DesktopBounds = loBounds
    End If

    ' Add the views. Each is named by its eProjectView number, by which SetView and Item find it.
    AddContent(New ucHome(aWorkspace, aDataFileProcessor), Common.eProjectView.Home)
    AddContent(aViewFactory.Viewer, Common.eProjectView.Viewer)
    AddContent(aViewFactory.Editor, Common.eProjectView.Editor)

    ' Add all of the analyses.
    AddAnalysis(Common.eAnalysisType.AutomatedFaulting)
    AddAnalysis(Common.eAnalysisType.OWL)
    AddAnalysis(Common.eAnalysisType.PowerSpectralDensity)
    AddAnalysis(Common.eAnalysisType.PrecisionBias)
    AddAnalysis(Common.eAnalysisType.APS)
    AddAnalysis(Common.eAnalysisType.ProfilerCertification)
    AddAnalysis(Common.eAnalysisType.Profilograph)
    AddAnalysis(Common.eAnalysisType.RideQuality)
    AddAnalysis(Common.eAnalysisType.RollingStraightedge)
    AddAnalysis(Common.eAnalysisType.SmoothnessAssurance)
    AddAnalysis(Common.eAnalysisType.CurlAndWarp)
    AddAnalysis(Common.eAnalysisType.Screener)

    ' With one column, the row count matches the number of shown analyses.
    ddAnalysisList.Gallery.RowCount = Common.Workspace.Options.SelectedAnalyses.Count

    ' Set the strings.
    LoadStrings()
    SetTitle()
  End Sub

  ''' <summary>
  ''' Reached only where WPF loads. WPF allows one application object per AppDomain, so an existing
  ''' one is reused.
  ''' </summary>
  Private Shared Function CreateWPFApplication() As Object
    If System.Windows.Application.Current IsNot Nothing Then Return System.Windows.Application.Current
    Return New System.Windows.Application()
  End Function

  ''' <summary>
  ''' The content control of a view, found by the name AddContent gave it. The analysis view stands
  ''' for the control of the selected analysis.
  ''' </summary>
  Default Friend ReadOnly Property Item(ByVal ViewIndex As Integer) As IContentControl
    Get
      If ViewIndex = Common.eProjectView.Analysis Then
        ViewIndex += CInt(Common.Workspace.Project.SelectedAnalysis.GetValue)
      End If

      Return CType(pnlContent.Controls.Item(ViewIndex.ToString(CultureInfo.InvariantCulture)), IContentControl)
    End Get
  End Property

  Private ReadOnly Property Project As Common.Project
    Get
      Return Common.Workspace.Project
    End Get
  End Property

  ''' <summary>
  ''' Adds one gallery entry and its content control. Every type passed must have a case below.
  ''' </summary>
  Private Sub AddAnalysis(ByVal Analysis As Common.eAnalysisType)
    Dim loGalleryItem As New GalleryItem() With {.Caption = Common.AnalysisType.ToString(Analysis), .Tag = Analysis}
    Dim loControl As IContentControl = Nothing

    Select Case Analysis
      Case Common.eAnalysisType.AutomatedFaulting
        loControl = New ucAFMMain
      Case Common.eAnalysisType.APS
        loControl = New ucAPSMain
      Case Common.eAnalysisType.PowerSpectralDensity
        loControl = New ucAnalysisPSDMain
      Case Common.eAnalysisType.RollingStraightedge
        loControl = New ucAnalysisRSEMain
      Case Common.eAnalysisType.Profilograph
        loControl = New ucAnalysisPGMain
      Case Common.eAnalysisType.ProfilerCertification
        loControl = New ucPCMain
      Case Common.eAnalysisType.RideQuality
        loControl = New ucAnalysisRQMain
      Case Common.eAnalysisType.SmoothnessAssurance
        loControl = New ucSAMMain
      Case Common.eAnalysisType.PrecisionBias
        loControl = New ucAnalysisPB
      Case Common.eAnalysisType.OWL
        loControl = New ucOWLMain
      Case Common.eAnalysisType.CurlAndWarp
        loControl = New Analyses.CW.CurlWarpMainV
      Case Common.eAnalysisType.Screener
        loControl = New Analyses.Screener.MainV
    End Select

    ddAnalysisList.Gallery.Groups.Item(0).Items.Add(loGalleryItem)
    ' Hidden items stay in the gallery, so a later change to SelectedAnalyses can show them again.
    loGalleryItem.Visible = Common.Workspace.Options.SelectedAnalyses.Contains(Analysis)
    AddContent(loControl, CInt(Common.eProjectView.Analysis) + CInt(Analysis))
  End Sub

  ''' <summary>
  ''' The name given here is the only key by which views are found later. Controls are left visible
  ''' here; frmMain_Load hides them after Initialize.
  ''' </summary>
  Private Sub AddContent(ByVal Content As IContentControl, ByVal ViewIndex As Integer)
    Content.Dock = DockStyle.Fill
    Content.Name = ViewIndex.ToString(CultureInfo.InvariantCulture)
    pnlContent.Controls.Add(Content)
    Content.Visible = True
  End Sub

  Private Sub EnableControls()
    ' Without a project, save and close are disabled.
    Dim lbProject As Boolean = Project IsNot Nothing
    tbbSave.Enabled = lbProject
    tbbSaveAs.Enabled = lbProject
    tbbCloseProject.Enabled = lbProject
  End Sub

  Private Sub LoadStrings()
    rpgMain.Text = Languages.Strings.Project
    rpgView.Text = Languages.Strings.View
    rpgDisplay.Text = Languages.Strings.Display
    rpgSelection.Text = Languages.Strings.Selection

    btnViewer.Caption = Languages.Strings.Viewer
    btnEditor.Caption = Languages.Strings.Editor
    btnAnalysisList.Caption = Languages.Strings.Analysis
    btnSaveLogs.Caption = Languages.Strings.SaveLogs
    btnUsersGuide.Caption = Languages.Strings.UsersGuide
    btnAbout.Caption = Languages.Strings.About
    btnRoadProfile.Caption = Languages.Strings.Support
    btnReleaseNotes.Caption = Languages.Strings.ReleaseNotes

    tbbSave.Caption = Languages.Strings.Save
    tbbSaveAs.Caption = Languages.Strings.SaveAsProject
    mnuSaveExportFiles.Caption = Languages.Strings.ExportFiles
    tbbCloseProject.Caption = Languages.Strings.CloseProject
    mnuRecentProjects.Caption = Languages.Strings.RecentProjects

    tbbOptions.Hint = Languages.Strings.Options
    tbbTemplateFiles.Hint = Languages.Strings.ManageAnalysisTemplates
    tbbReportScreenshot.Hint = Languages.Strings.Screenshot
    tbbResources.Hint = Languages.Strings.Resources
    btnAddFile.Caption = Languages.Strings.AddFile
    btnLeft.Hint = Languages.Strings.Left
    btnCenter.Hint = Languages.Strings.Center
    btnRight.Hint = Languages.Strings.Right
    btnAll.Hint = Languages.Strings.AllProfiles
    btnClear.Hint = Languages.Strings.ClearSelections

    chkMileposts.Caption = Languages.Strings.UseMileposts
    chkShowEvents.Caption = Languages.Strings.ShowEvents

    tbbUnits.Caption = Languages.Strings.Units
    tbbReport.Caption = Languages.Strings.Report
  End Sub

  Private Sub SetAnalysisButton()
    ' Change the button text and image to those of the selected analysis.
    btnAnalysis.Caption = Languages.Strings.Analysis & Environment.NewLine & Project.SelectedAnalysis.ToShortString()

    For Each loItem As GalleryItem In ddAnalysisList.Gallery.Groups.Item(0).Items
      If CInt(loItem.Tag) = CInt(Project.SelectedAnalysis.GetValue) Then
        btnAnalysis.LargeGlyph = loItem.Image
        Exit For
      End If
    Next
  End Sub

  ''' <summary>
  ''' Without a project the caption is the version string alone. With one, an empty title reads
  ''' "New Project", and a dirty project adds " (Modified)".
  ''' </summary>
  Private Sub SetTitle()
    Dim lsTitle As String = String.Empty

    If Project IsNot Nothing Then
      lsTitle = Project.Title
      If lsTitle.Length = 0 Then lsTitle = "New Project"
      If Project.IsDirty Then lsTitle &= " (Modified)"
      lsTitle &= " - Example Co"
    End If

    Me.Text = lsTitle & Languages.Strings.ZaldaTixPlusVersion
  End Sub

  ''' <summary>
  ''' Shows one content control by name and hides the rest. None, the view without a project, is
  ''' the home screen.
  ''' </summary>
  Private Sub SetView(ByVal View As Common.eProjectView, Optional ByVal ShouldFinish As Boolean = False)
    If View = Common.eProjectView.None Then View = Common.eProjectView.Home

    ' Down is set while mbReady is False, so the buttons' handlers do not switch views again.
    mbReady = False
    If ShouldFinish Then
      Select Case View
        Case Common.eProjectView.Editor
          btnEditor.Down = True
        Case Common.eProjectView.Viewer
          btnViewer.Down = True
        Case Common.eProjectView.Analysis
          btnAnalysis.Down = True
      End Select
    End If
    mbReady = True

    If View = Common.eProjectView.Analysis Then SetAnalysisButton()

    ' Make all other views invisible.
    Dim loView As IContentControl = Me(View)
    For Each loContent As IContentControl In pnlContent.Controls
      If loContent IsNot loView Then loContent.Hide()
    Next
    System.Windows.Forms.Application.DoEvents()

    ' The project groups of the ribbon are hidden on the home screen.
    Dim lbProjectView As Boolean = View <> Common.eProjectView.Home
    rpgMain.Visible = lbProjectView
    rpgView.Visible = lbProjectView
    rpgSelection.Visible = lbProjectView
    rpgDisplay.Visible = lbProjectView
    If lbProjectView Then Project.CurrentView.SetValue(View)
    System.Windows.Forms.Application.DoEvents()

    ' Make the current view visible; showing it again would run its Show twice.
    If Not loView.Visible Then loView.Show(RibbonControl)
    System.Windows.Forms.Application.DoEvents()
    EnableControls()
  End Sub

  Private Sub UpdateUnitMenu()
    With Project
      If .UsingMetric.GetValue Then
        ' Check the metric menus.
        If .DistanceUnit = LORDATIX.Units.eUnit.Kilometers Then
          If .ElevationUnit = LORDATIX.Units.eUnit.Centimeters Then
            mnuUnitsLongLong.Down = True
          ElseIf .ElevationUnit = LORDATIX.Units.eUnit.Millimeters Then
            mnuUnitsLongShort.Down = True
          End If
        ElseIf .DistanceUnit = LORDATIX.Units.eUnit.Meters Then
          If .ElevationUnit = LORDATIX.Units.eUnit.Centimeters Then
            mnuUnitsShortLong.Down = True
          ElseIf .ElevationUnit = LORDATIX.Units.eUnit.Millimeters Then
            mnuUnitsShortShort.Down = True
          End If
        End If
      Else
        ' Check the imperial menus.
        If .DistanceUnit = LORDATIX.Units.eUnit.Miles Then
          If .ElevationUnit = LORDATIX.Units.eUnit.Feet Then
            mnuUnitsLongLong.Down = True
          ElseIf .ElevationUnit = LORDATIX.Units.eUnit.Inches Then
            mnuUnitsLongShort.Down = True
          End If
        ElseIf .DistanceUnit = LORDATIX.Units.eUnit.Feet Then
          If .ElevationUnit = LORDATIX.Units.eUnit.Feet Then
            mnuUnitsShortLong.Down = True
          ElseIf .ElevationUnit = LORDATIX.Units.eUnit.Inches Then
            mnuUnitsShortShort.Down = True
          End If
        End If
      End If
    End With
  End Sub

  ''' <summary>
  ''' Moves the file to the front of RecentProjects without duplicates. A project with no file name
  ''' is left out. May run off the UI thread through ProjectSaved, so the title update is marshalled.
  ''' </summary>
  Private Sub UpdateRecentProjects()
    Dim lsFilename As String = Project.Filename
    If lsFilename.Length > 0 Then
      LORDATIX.UI.Win.WindowsUtils.AddToRecentDocs(lsFilename)

      Dim liIndex As Integer = Common.Workspace.Options.RecentProjects.IndexOf(lsFilename)
      If liIndex <> -1 Then Common.Workspace.Options.RecentProjects.RemoveAt(liIndex)
      Common.Workspace.Options.RecentProjects.Insert(0, lsFilename)
      Common.Workspace.Options.Save()
    End If

    If InvokeRequired Then
      BeginInvoke(New Action(AddressOf SetTitle))
    Else
      SetTitle()
    End If
  End Sub

  ''' <summary>
  ''' Called on the UI thread by Workspace_ProjectLoaded.
  ''' </summary>
  Private Sub ProjectLoadedEvent()
    ' Ribbon values are set while mbReady is False, so their handlers do not write back.
    mbReady = False

    UpdateRecentProjects()
    tbbMileposts.EditValue = Project.UsingMileposts.GetValue
    tbbShowEvents.EditValue = Project.ShowEvents.GetValue
    UpdateUnitMenu()

    ' Select the selected analysis.
    For Each loItem As GalleryItem In ddAnalysisList.Gallery.Groups.Item(0).Items
      If CInt(loItem.Tag) = CInt(Project.SelectedAnalysis.GetValue) Then
        loItem.Checked = True
        Exit For
      End If
    Next

    ' The Curl and Warp and the screener views work on view models of the project's analyses;
    ' CloseProject's ClearData releases them.
    DirectCast(Me(CInt(Common.eProjectView.Analysis) + CInt(Common.eAnalysisType.CurlAndWarp)), Analyses.CW.CurlWarpMainV).ViewModel =
      New Analyses.CW.CurlWarpMainVM(DirectCast(Project.Analyses.Item(Common.eAnalysisType.CurlAndWarp), Common.Analyses.CW.Analysis), Project.Files)
    DirectCast(Me(CInt(Common.eProjectView.Analysis) + CInt(Common.eAnalysisType.Screener)), Analyses.Screener.MainV).ViewModel =
      New Analyses.Screener.MainVM(DirectCast(Project.Analyses.Item(Common.eAnalysisType.Screener), Common.Analyses.Screener.Analysis), Project.Files)

    ' Update the screens.
    For Each loContent As IContentControl In pnlContent.Controls
      loContent.UpdateData()
      loContent.UpdateLanguage()
    Next

    ' A project opens on one of its views; the home screen is the one without a project. The
    ' analysis button keeps the selected analysis while Editor or Viewer is shown.
    Dim leView As Common.eProjectView = Project.CurrentView.GetValue
    If leView < Common.eProjectView.Viewer Then leView = Common.eProjectView.Viewer
    If leView = Common.eProjectView.Editor OrElse leView = Common.eProjectView.Viewer Then SetAnalysisButton()
    SetView(leView, True)

    If Project.ErrorLoadingFiles Then
      LORDATIX.UI.Win.WindowsUtils.ShowMessageBox(Me, Languages.Strings.ErrorLoadingFiles, Languages.Strings.ZaldaTix, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
    End If

    ' Track renamed files and the dirty state; CloseProject disconnects both.
    AddHandler Project.Files.NameChanged, AddressOf Files_NameChanged
    AddHandler Project.Dirty, AddressOf Project_Dirty

    tmrAutoRecovery.Start()
    mbReady = True
  End Sub

  Private Sub Files_NameChanged(ByVal asFileKey As String)
    ' Any rename refreshes every view, visible or not.
    For Each loContent As IContentControl In pnlContent.Controls
      loContent.UpdateData()
    Next
  End Sub

  ''' <summary>
  ''' Dirty may be raised off the UI thread. BeginInvoke updates the title without making the caller
  ''' wait.
  ''' </summary>
  Private Sub Project_Dirty()
    If InvokeRequired Then
      BeginInvoke(New Action(AddressOf SetTitle))
    Else
      SetTitle()
    End If
  End Sub

  ''' <summary>
  ''' Saves the project to its own file, or to aFile when one is given. Runs off the UI thread.
  ''' </summary>
  Private Function WriteProject(Optional ByVal aFile As String = Nothing) As Boolean
    If String.IsNullOrEmpty(aFile) Then Return CurrentWorkspace.SaveProject()
    Return CurrentWorkspace.SaveProject(aFile)
  End Function

  Private Sub btnSaveLogs_ItemClick(ByVal sender As Object, ByVal e As DevExpress.XtraBars.ItemClickEventArgs) Handles btnSaveLogs.ItemClick
    If Me.mbReady Then
      Dim lsFile As String = Utils.AskFileSaveName(Me, "log", "Log file|*.log", "zaldatix.log")
      ' An empty name means the dialog was cancelled.
      If lsFile.Length > 0 AndAlso Not SaveLogs(lsFile) Then
        LORDATIX.UI.Win.WindowsUtils.ShowMessageBox(Me, Languages.Strings.ErrorSavingLogs, Languages.Strings.ZaldaTix, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
      End If
    End If
  End Sub

  ''' <summary>
  ''' Zips the log files of the local application folder into asFile.
  ''' </summary>
  Private Shared Function SaveLogs(ByVal asFile As String) As Boolean
    Try
      Using loZip As ICSharpCode.SharpZipLib.Zip.ZipFile = ICSharpCode.SharpZipLib.Zip.ZipFile.Create(asFile)
        loZip.BeginUpdate()
        For Each lsLog As String In System.IO.Directory.GetFiles(Common.Workspace.LocalAppDataPath, "*.log")
          loZip.Add(lsLog, System.IO.Path.GetFileName(lsLog))
        Next
        loZip.CommitUpdate()
      End Using
      Return True
    Catch ex As Exception
      Return False
    End Try
  End Function

End Class
