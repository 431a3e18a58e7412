' Shows the project's data files as a stacked list of profile panels, lets the user pick profiles
' into the shared viewer selection, and draws the chosen ones on a chart and, where WPF is
' available and the data has coordinates, on a map. Selection changes go from the panels or ribbon
' actions into moViewer, then into ViewerCharts for the chart, then through UpdateVisualization
' for the results area, the map and the report button. UpdateData must run before Show or any
' selection action, because it subscribes to project and file-collection events and assigns
' moViewer; ClearData unhooks those events and sets moViewer to Nothing. Map handlers are attached
' when the map is created and detached in Hide, and map zoom and center are written back into the
' viewer so later redraws restore them.
Imports DevExpress.XtraBars
Imports ZaldaTix.Common
Imports ZaldaTix.Languages
Imports ZaldaTix.Reports
Imports ZaldaTix.Wpf
Imports LORDATIX.Profiles
Imports LORDATIX.UI.Win.WindowsUtils

Public NotInheritable Class ucViewer : Inherits IContentControl
    ''' <summary>
    ''' Passed to the import dialog when dropped files fail to load.
    ''' </summary>
    Private ReadOnly _dataFileProcessor As DataFileProcessor
    ''' <summary>
    ''' Shared viewer state taken from Workspace.Project.Viewer in UpdateData. It is Nothing before
    ''' that call and after ClearData, so Show, UpdateVisualization and the selection actions, which
    ''' use it without a check, need UpdateData first; only the map memory handlers test it for
    ''' Nothing.
    ''' </summary>
    Private moViewer As Common.Viewer
    ''' <summary>
    ''' Ribbon item looked up by name in Initialize; it is enabled only while at least one profile
    ''' is selected.
    ''' </summary>
    Private Property ReportButton As BarItem

#Region "Initialization"
    Public Sub New(aDataFileProcessor As DataFileProcessor)
        InitializeComponent()

        _dataFileProcessor = aDataFileProcessor
    End Sub

    Private Sub ucViewer_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        '### The scrollable panel seems to be buggy.  It doesn't show the vertical scroll bar properly, but by hiding and showing
        '### it we can get it to work better.  We'll keep it there but make it invisible to keep the viewer profiles from being cut off.
        pnlProfiles.HorizontalScroll.Visible = False
        pnlProfiles.AutoScroll = True

        ' Starts the results area with the same arguments InitializeMap uses when there is no map
        ' to show; the map is added later, once the selection has mappable data.
        ucResults.Initialize(True, False, False)
        ' Printing the chart redraws it through chartProfiles_DrawChartForPrinting instead of
        ' using the on-screen chart as is.
        AddHandler ucResults.Chart.DrawChartForPrinting, AddressOf chartProfiles_DrawChartForPrinting
    End Sub

    ''' <summary>
    ''' Set up menus that only have items for the viewer.
    ''' </summary>
    Public Overrides Sub Initialize(aoRibbon As Ribbon.RibbonControl)
        MyBase.Initialize(aoRibbon)

        ' Initialize must run before Show or any selection change, since those set
        ' ReportButton.Enabled.
        ReportButton = aoRibbon.Items.Item("tbbReport")
    End Sub

    Private Sub AddFileToChart(aFile As DataFile)
        'Add all profiles that fall within the chart range.
        For Each lProfile In aFile.Profiles
            ' Each profile goes through AddProfileToChart, so UpdateVisualization runs once per
            ' profile rather than once per file.
            AddProfileToChart(aFile.Key.GetValue, lProfile.Key)
        Next
    End Sub

    Private Sub AddProfileToChart(asFileKey As String, asProfileKey As String)
        'Both selects the profile & graphs it.
        moViewer.AddProfile(asFileKey, asProfileKey)
        ' GetItem reads back the entry AddProfile just stored, so the chart series is built from
        ' the stored selection rather than from the raw keys.
        ViewerCharts.AddSelection(moViewer.SelectedProfiles.GetItem(asFileKey, asProfileKey), ucResults.Chart.Chart)
        UpdateVisualization()
    End Sub

    Public Overrides Sub Hide()
        Visible = False
        Enabled = False

        ' These five removals mirror the handlers InitializeMap adds when it creates the map, so a
        ' later Show can re-add them without duplicates. The legend is cleared before the map is
        ' detached.
        If ucResults.HasMap Then
            RemoveHandler ucResults.Map.ZoomChanged, AddressOf Map_ZoomChanged
            RemoveHandler ucResults.Map.MapCenterChanged, AddressOf Map_MapCenterChanged
            RemoveHandler ucResults.Map.DrawMapForPrinting, AddressOf Map_DrawMapForPrinting
            RemoveHandler ucResults.Map.ExportToKML, AddressOf Map_ExportToKML
            RemoveHandler ucResults.Map.ExportToKMZ, AddressOf Map_ExportToKMZ
            ucResults.Map.Legend = Nothing
            ucResults.DetachMap()
        End If
    End Sub

    Public Overrides Sub Show(aoRibbon As Ribbon.RibbonControl)
        Enabled = True
        aoRibbon.Items.Item("btnLeft").Enabled = True
        aoRibbon.Items.Item("btnCenter").Enabled = True
        aoRibbon.Items.Item("btnRight").Enabled = True
        aoRibbon.Items.Item("btnAll").Enabled = True
        aoRibbon.Items.Item("btnClear").Enabled = True
        ' The four selection buttons and Clear are always enabled here, but reporting needs a
        ' non-empty selection.
        ReportButton.Enabled = moViewer.SelectedProfiles.Count > 0

        'Restore the map (none where WPF cannot load).
        InitializeMap()
        ' Hide detached the map and UpdateVisualization skips the map while the control is hidden,
        ' so the map has to be rebuilt and drawn here before Visible is set.
        If ucResults.HasMap Then DrawMap(ucResults.Map)

        Visible = True
    End Sub

#End Region

#Region "Profiles Panel"
    Private Sub LoadProfiles()
        ' While Ready is False, ProfileCheckedChangedHandler and ViewerProfile_PropertyChanged
        ' ignore the check and property events raised as the panels are rebuilt.
        Ready = False

        'Hide "Add To Chart" buttons during the resume.
        pnlProfiles.SuspendLayout()

        'Cleanup.
        For Each lCtrl As ucViewerProfile In pnlProfiles.Controls
            ' Each old panel is cleared before ClearControls removes it from the panel list.
            lCtrl.Clear()
        Next
        ClearControls(pnlProfiles.Controls)

        Dim loControl As ucViewerProfile
        ' Files are taken in name order, and each new panel is moved to child index 0. Top docking
        ' is laid out from the highest index down, so for files B and A the panel for A ends at
        ' index 1, docks first and sits above B, which gives an alphabetical top-to-bottom list.
        For Each loFile In Workspace.Project.Files.OrderBy(Function(item) item.Name)
            loControl = New ucViewerProfile(moViewer, Workspace.Project.Files, loFile)
            ' The name is the file key, which lets Files_FileRemoved find the panel with
            ' Controls(asKey) and RemoveByKey.
            loControl.Name = loFile.Key.GetValue
            loControl.Dock = DockStyle.Top
            AddHandler loControl.ProfileCheckedChanged, AddressOf ProfileCheckedChangedHandler
            AddHandler loControl.PropertyChanged, AddressOf ViewerProfile_PropertyChanged

            pnlProfiles.Controls.Add(loControl)
            pnlProfiles.Controls.SetChildIndex(loControl, 0)
        Next

        'Restore "Add To Chart" buttons.
        pnlProfiles.ResumeLayout()

        Ready = True
    End Sub

    Public Overrides Sub PerformAction(aiAction As eAction)
        Select Case aiAction
            Case eAction.SelectCenter
                'Add asphalt and concrete profiles next to each other to the chart.
                AddSelections(eChannelType.Center)
            Case eAction.SelectAll
                'Add all profiles within the selected range+tolerance to the chart.
                AddSelections()
            Case eAction.SelectLeft
                'Add left wheel path profiles to the chart.
                AddSelections(eChannelType.Left)
            Case eAction.SelectRight
                'Add right wheel path profiles to the chart.
                AddSelections(eChannelType.Right)

            Case eAction.ClearSelection
                ' The emptied selection is drawn as a blank chart, and then pushed back to every
                ' panel so their checks match it.
                moViewer.SelectedProfiles.Clear()
                ViewerCharts.DrawChart(ucResults.Chart.Chart, False, False)
                UpdateVisualization()

                For Each ctrl As ucViewerProfile In pnlProfiles.Controls
                    ctrl.UpdateSelections(moViewer.SelectedProfiles)
                Next
        End Select
    End Sub

#Region "Add Profile Types"
    Private Sub AddSelections()
        ' Painting is suspended while series are added, so the chart repaints once at
        ' ResumePainting instead of once per profile.
        ucResults.Chart.Chart.SuspendPainting()

        Dim loFiles As DataFileCollection = Workspace.Project.Files
        For Each loFile As DataFile In loFiles
            For Each lProfile In loFile.Profiles
                ' The Contains test skips profiles already selected, so running the action twice
                ' adds nothing twice. Unlike AddProfileToChart, UpdateVisualization runs once
                ' after the loop.
                If Not moViewer.SelectedProfiles.Contains(loFile.Key.GetValue, lProfile.Key) Then
                    'Add profile to checklist & to chart.
                    moViewer.AddProfile(loFile.Key.GetValue, lProfile.Key)
                    ViewerCharts.AddSelection(moViewer.SelectedProfiles.GetItem(loFile.Key.GetValue, lProfile.Key), ucResults.Chart.Chart)
                End If
            Next
        Next

        ucResults.Chart.Chart.ResumePainting()

        'Update the tables & map.
        UpdateVisualization()

        For Each ctrl As ucViewerProfile In pnlProfiles.Controls
            ctrl.UpdateSelections(moViewer.SelectedProfiles)
        Next
    End Sub

    Private Sub AddSelections(aiLocation As eChannelType)
        ucResults.Chart.Chart.SuspendPainting()

        Dim loFiles As DataFileCollection = Workspace.Project.Files
        For Each loFile As DataFile In loFiles
            For Each lProfile In loFile.Profiles
                ' Only profiles whose Type equals the requested channel are added; for example
                ' SelectLeft adds just the eChannelType.Left profiles that are not yet selected.
                If lProfile.Type.GetValue = aiLocation AndAlso Not moViewer.SelectedProfiles.Contains(loFile.Key.GetValue, lProfile.Key) Then
                    'Add profile to checklist & to chart.
                    moViewer.AddProfile(loFile.Key.GetValue, lProfile.Key)
                    ViewerCharts.AddSelection(moViewer.SelectedProfiles.GetItem(loFile.Key.GetValue, lProfile.Key), ucResults.Chart.Chart)
                End If
            Next
        Next

        ucResults.Chart.Chart.ResumePainting()

        'Update the tables & map.
        UpdateVisualization()

        For Each ctrl As ucViewerProfile In pnlProfiles.Controls
            ctrl.UpdateSelections(moViewer.SelectedProfiles)
        Next
    End Sub

#End Region
#End Region

#Region "Redraw"
    Private Sub RedrawFile(asFileKey As String)
        ucResults.Chart.Chart.SuspendPainting()
        ' Rebuilds the series for this file's selections from the current file data; since the
        ' axes may change with it, they are reformatted before painting resumes, which gives one
        ' repaint.
        ViewerCharts.UpdateSelection(Workspace.Project.Files(asFileKey), ucResults.Chart.Chart)
        UpdateVisualization()

        'Format the axes again.
        ucResults.Chart.Chart.FormatAxisAnnotation(C1.Win.C1Chart.AxisIdEnum.X)
        ucResults.Chart.Chart.FormatAxisAnnotation(C1.Win.C1Chart.AxisIdEnum.Y)

        ucResults.Chart.Chart.ResumePainting()
    End Sub

#End Region

#Region "Update UI"
    ''' <summary>
    ''' Updates the charts, map, and ribbon to allow/disallow visualization of data.
    ''' </summary>
    Private Sub UpdateVisualization()
        ' With no selection the results area is cleared; otherwise the axis ranges are
        ' recalculated from the current series and chart interaction is turned on.
        If moViewer.SelectedProfiles.Count = 0 Then
            ucResults.Clear()

            If Visible Then ReportButton.Enabled = False
        Else
            ucResults.Chart.UpdateDefaultAxisRanges(False)
            ucResults.Chart.InteractionEnabled = True

            'This prevents the map from being reloaded when it's fade-transitioning.
            If Visible Then ReportButton.Enabled = True
        End If

        ' The report button and the map are touched only while the control is visible; Show
        ' performs the same map setup when it becomes visible.
        If Visible Then
            'Set up the map (none where WPF cannot load).
            InitializeMap()
            If ucResults.HasMap Then DrawMap(ucResults.Map)

            If ucResults.HasMap Then
                'Set up navigation item UI.
                ucResults.Map.NavigationItems.Clear()
                MapUtils.AddNavigationItems(ucResults.Map, moViewer.SelectedProfiles)
            End If
        End If
    End Sub

#End Region

#Region "Map"
    Private Sub InitializeMap()
        ' A map is created only when the WPF host is available and at least one selected profile
        ' has mappable data; otherwise the results area is reset to chart-only.
        If Wpf.WpfHost.IsAvailable AndAlso moViewer.SelectedProfiles.HasMappableData(Workspace.Project.Files) Then
            ' Handlers are added only when the map is first created here, which pairs them
            ' one-to-one with the removals in Hide.
            If Not ucResults.HasMap Then
                ucResults.Initialize(True, True, False)

                'Add event handlers to the map.
                AddHandler ucResults.Map.ZoomChanged, AddressOf Map_ZoomChanged
                AddHandler ucResults.Map.MapCenterChanged, AddressOf Map_MapCenterChanged
                AddHandler ucResults.Map.DrawMapForPrinting, AddressOf Map_DrawMapForPrinting
                AddHandler ucResults.Map.ExportToKML, AddressOf Map_ExportToKML
                AddHandler ucResults.Map.ExportToKMZ, AddressOf Map_ExportToKMZ
            End If

            ' Overlays and navigation items are cleared on every call, so DrawMap always starts
            ' from an empty map.
            ucResults.Map.ClearOverlays()
            ucResults.Map.NavigationItems.Clear()
        Else 'If no data is located on the map don't show the map.
            ucResults.Initialize(True, False, False)
        End If
    End Sub

    ''' <summary>
    ''' aoMap is either the on-screen map or the printing map handed over by Map_DrawMapForPrinting;
    ''' nothing is drawn when the selection has no mappable data.
    ''' </summary>
    Private Sub DrawMap(aoMap As MapControl)
        If moViewer.SelectedProfiles.HasMappableData(Workspace.Project.Files) Then
            'Restore the map to the saved center & zoom.
            MapUtils.SetDefaultLocation(moViewer.SelectedProfiles, moViewer.CenterLatitude, moViewer.CenterLongitude)

            'The zoom may not be set before the center is set; it goes to street view for some reason.
            aoMap.SetView(moViewer.MapZoomLevel.GetValue, moViewer.CenterLatitude.GetValue, moViewer.CenterLongitude.GetValue)

            'Update the map.
            For Each lCheck As SelectedProfile In moViewer.SelectedProfiles
                ' Each selection is expanded against the project's files to reach its section;
                ' sections without a route are skipped.
                Dim loSelection As ExpandedSelection = lCheck.Expand(Workspace.Project.Files.AsReadOnlyDictionary)

                If loSelection.Section.Route IsNot Nothing Then
                    MapUtils.DrawSection(loSelection.Section)
                End If
            Next

            'Draw start & stop points.
            MapUtils.DrawStartStop(aoMap, moViewer.SelectedProfiles)

            'Draw events.
            If Workspace.Project.ShowEvents.GetValue = True Then
                MapUtils.DrawEvents(aoMap, moViewer.SelectedProfiles)
            End If

            'Set up navigation item UI.
            MapUtils.AddNavigationItems(aoMap, moViewer.SelectedProfiles)
        End If
    End Sub

#End Region

#Region "Data"
    ''' <summary>
    ''' This will clear the data so the print UI doesn't print stale data.
    ''' </summary>
    Public Overrides Sub ClearData()
        ' Handlers are removed first, so events raised during teardown no longer reach a viewer
        ' about to become Nothing. Files may be Nothing here, so its handlers are removed only
        ' when it exists.
        RemoveHandler Workspace.Project.DoneAddingFiles, AddressOf Project_DoneAddingFiles
        RemoveHandler Workspace.Project.FileAdded, AddressOf Project_FileAddedHandler
        If Workspace.Project.Files IsNot Nothing Then
            RemoveHandler Workspace.Project.Files.FileRemoved, AddressOf Files_FileRemoved
            RemoveHandler Workspace.Project.Files.FileDataChanged, AddressOf Files_FileDataChanged
            RemoveHandler Workspace.Project.Files.SectionDataChanged, AddressOf Files_SectionDataChanged
        End If

        ucResults.Clear()
        For Each lCtrl As ucViewerProfile In pnlProfiles.Controls
            lCtrl.Clear()
        Next
        ClearControls(pnlProfiles.Controls)
        moViewer = Nothing
    End Sub

    Public Overrides Sub UpdateData()
        ' Removing every handler before adding it means each is subscribed exactly once even when
        ' UpdateData is called repeatedly, since removing a handler that is not subscribed does
        ' nothing.
        RemoveHandler Workspace.Project.DoneAddingFiles, AddressOf Project_DoneAddingFiles
        RemoveHandler Workspace.Project.FileAdded, AddressOf Project_FileAddedHandler
        RemoveHandler Workspace.Project.Files.FileRemoved, AddressOf Files_FileRemoved
        RemoveHandler Workspace.Project.Files.FileDataChanged, AddressOf Files_FileDataChanged
        RemoveHandler Workspace.Project.Files.SectionDataChanged, AddressOf Files_SectionDataChanged

        AddHandler Workspace.Project.Files.FileDataChanged, AddressOf Files_FileDataChanged
        AddHandler Workspace.Project.DoneAddingFiles, AddressOf Project_DoneAddingFiles
        AddHandler Workspace.Project.FileAdded, AddressOf Project_FileAddedHandler
        AddHandler Workspace.Project.Files.FileRemoved, AddressOf Files_FileRemoved

        'Recalc can change section data, which affects the chart.
        AddHandler Workspace.Project.Files.SectionDataChanged, AddressOf Files_SectionDataChanged

        moViewer = Workspace.Project.Viewer

        'Restore object data.
        splitViewer.SplitterPosition = Workspace.Options.ViewerWidth
        LoadProfiles()
        ' Same chart call ClearSelection uses; printing passes True as the last argument instead.
        ViewerCharts.DrawChart(ucResults.Chart.Chart, False, False)
        UpdateVisualization()
    End Sub

    Public Overrides Sub UpdateLanguage()
        For Each lCtrl As ucViewerProfile In pnlProfiles.Controls
            lCtrl.UpdateLanguage()
        Next
        ucResults.UpdateStrings()
    End Sub

    Private Sub Project_FileAddedHandler(aoFile As DataFile)
        ' Files can be added from a worker thread (drag-and-drop runs AddFiles in Task.Run), so
        ' LoadProfiles is queued to the UI thread with BeginInvoke, which does not block the
        ' raising thread.
        If InvokeRequired Then
            BeginInvoke(New Action(AddressOf LoadProfiles))
        Else
            LoadProfiles()
        End If
    End Sub

    Private Sub Project_DoneAddingFiles()
        If InvokeRequired Then
            BeginInvoke(New Action(AddressOf LoadProfiles))
        Else
            LoadProfiles()
        End If
    End Sub

    ''' <summary>
    ''' Adds new data to report object & chart after some changes.
    ''' </summary>
    Private Sub Files_SectionDataChanged(asFileKey As String, asSectionKey As String)
        ' Unlike the file-added handlers, calls off the UI thread are ignored here rather than
        ' marshalled. A redraw happens only when the file has selections and the changed section
        ' is the one selected for it.
        If (Not InvokeRequired) Then
            If moViewer.SelectedProfiles.ContainsFile(asFileKey) AndAlso moViewer.SelectedProfiles.GetSectionKey(asFileKey) = asSectionKey Then
                RedrawFile(asFileKey)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Adds new data to report object & chart after some changes.
    ''' </summary>
    Private Sub Files_FileDataChanged(asKey As String)
        If (Not InvokeRequired) Then
            RedrawFile(asKey)
        End If
    End Sub

    ''' <summary>
    ''' Removes a file from the statistics if a file is removed from the project.
    ''' </summary>
    Private Sub Files_FileRemoved(asKey As String, asName As String)
        ' The panel is fetched before removal so it can be cleared and disposed; RemoveByKey only
        ' detaches it.
        Dim loCtrl As ucViewerProfile = TryCast(pnlProfiles.Controls(asKey), ucViewerProfile)
        pnlProfiles.Controls.RemoveByKey(asKey)
        If loCtrl IsNot Nothing Then
            loCtrl.Clear()
            loCtrl.Dispose()
        End If
        ViewerCharts.RemoveFileFromChart(asKey, ucResults.Chart.Chart)
        UpdateVisualization()
    End Sub

#End Region

#Region "Event Handlers"
    Private Sub ProfileCheckedChangedHandler(asFileKey As String, asProfileKey As String, abChecked As Boolean)
        ' Ready is False during LoadProfiles and drag-drop imports, so checks set while panels
        ' rebuild neither add nor remove selections.
        If Ready Then
            If abChecked Then
                'Add profile to checklist & chart.
                moViewer.AddProfile(asFileKey, asProfileKey)
                ViewerCharts.AddSelection(moViewer.SelectedProfiles.GetItem(asFileKey, asProfileKey), ucResults.Chart.Chart)
            Else
                'Remove profile to checklist & chart.
                moViewer.RemoveProfile(asFileKey, asProfileKey)
                ViewerCharts.RemoveProfile(asFileKey, asProfileKey, ucResults.Chart.Chart)
            End If

            UpdateVisualization()
        End If
    End Sub

    Private Sub ViewerProfile_PropertyChanged(sender As Object, e As ComponentModel.PropertyChangedEventArgs)
        If Ready Then
            'Update section selection.
            Dim loCtrl As ucViewerProfile = sender
            For Each lCheck In moViewer.SelectedProfiles
                If lCheck.FileKey.GetValue = loCtrl.FileKey Then
                    lCheck.SectionKey.SetValue(loCtrl.SectionKey)
                End If
            Next

            'We then need to update the chart.  This is a special case--it updates everything for a file even if a single check is changed.
            RedrawFile(loCtrl.FileKey)
        End If
    End Sub

    ''' <summary>
    ''' The Async Sub runs AddFiles on a thread-pool thread while the status window shows, then
    ''' continues on the UI thread, where the chart and panels are updated. A drop that is not a
    ''' file list exits before Ready changes.
    ''' </summary>
    Private Async Sub chartProfiles_DragDrop(sender As Object, e As DragEventArgs) Handles ucResults.DragDrop
        Dim lsFileNames As String() = TryCast(e.Data.GetData(DataFormats.FileDrop), String())

        If lsFileNames Is Nothing Then Exit Sub
        Ready = False
        Dim loStatus = Wpf.WpfHost.CreateStatusWindow(New StatusVM With {.Message = Strings.AddingFiles}, ParentForm)
        loStatus.Show()
        Dim loFiles = Await Task.Run(Function() Workspace.Project.AddFiles(lsFileNames))

        ' Take successfully-added files
        For Each loResult In loFiles.Where(Function(lItem) lItem.Success)
            ' Only successfully added files reach the chart; failed ones are listed by their
            ' original paths in the import dialog below.
            AddFileToChart(loResult.DataFile)
        Next

        LoadProfiles()

        loStatus.Hide()

        'Show import dialog.
        If loFiles.Any(Function(lResult) Not lResult.Success) Then
            Using frmImportFiles As New frmImportFiles((From lResult In loFiles Where Not lResult.Success Select lResult.OriginalFile), _dataFileProcessor)
                frmImportFiles.ShowDialog(ParentForm)
            End Using
        End If

        Ready = True
    End Sub

    Private Sub chartProfiles_DragOver(sender As Object, e As DragEventArgs) Handles ucResults.DragOver
        ' Copy is offered only for file lists, which is what allows the DragDrop handler to run.
        If e.Data.GetDataPresent(DataFormats.FileDrop) Then
            e.Effect = DragDropEffects.Copy
        Else
            e.Effect = DragDropEffects.None
        End If
    End Sub

    Private Sub chartProfiles_DrawChartForPrinting(aoChart As LORDATIX.UI.Win.ChartEx)
        ViewerCharts.DrawChart(aoChart, False, True)
    End Sub
#End Region

#Region "Map Events"
    ''' <summary>
    ''' Same import as a drop on the chart, but nothing is added to the chart; the panels are
    ''' rebuilt through the FileAdded and DoneAddingFiles handlers.
    ''' </summary>
    Private Async Sub pnlProfiles_DragDrop(sender As Object, e As DragEventArgs) Handles pnlProfiles.DragDrop
        Dim lsFileNames As String() = TryCast(e.Data.GetData(DataFormats.FileDrop), String())

        If lsFileNames Is Nothing Then Exit Sub
        Ready = False
        Dim loStatus = Wpf.WpfHost.CreateStatusWindow(New StatusVM With {.Message = Strings.AddingFiles}, ParentForm)
        loStatus.Show()
        Dim loFiles = Await Task.Run(Function() Workspace.Project.AddFiles(lsFileNames))

        loStatus.Hide()

        'Show import dialog.
        If loFiles.Any(Function(item) Not item.Success) Then
            Using frmImportFiles As New frmImportFiles((From lResult In loFiles Where Not lResult.Success Select lResult.OriginalFile), _dataFileProcessor)
                frmImportFiles.ShowDialog(ParentForm)
            End Using
        End If

        Ready = True
    End Sub

    Private Sub pnlProfiles_DragOver(sender As Object, e As DragEventArgs) Handles pnlProfiles.DragOver
        If e.Data.GetDataPresent(DataFormats.FileDrop) Then
            e.Effect = DragDropEffects.Copy
        Else
            e.Effect = DragDropEffects.None
        End If
    End Sub

    Private Sub splitViewer_SplitterMoved(sender As Object, e As EventArgs) Handles splitViewer.SplitterMoved
        ' The width is saved on every move, so it survives between sessions and UpdateData
        ' restores it.
        Workspace.Options.ViewerWidth = splitViewer.SplitterPosition
        Workspace.Options.Save()
    End Sub
#End Region

#Region "Printing"
    Private Sub Map_DrawMapForPrinting(aoMap As MapControl)
        DrawMap(aoMap)
    End Sub

#End Region

#Region "KML Export"
    Private Sub Map_ExportToKML(asFile As String)
        ' KML and KMZ export share ViewerGenerator.CreateKML for the content and differ only in
        ' the KML helper that writes the file.
        KML.ToKML(Workspace.Project, asFile, Sub(loProject, loStream) ViewerGenerator.CreateKML(loProject, loStream))
    End Sub

    Private Sub Map_ExportToKMZ(asFile As String)
        KML.ToKMZ(Workspace.Project, asFile, Sub(loProject, loStream) ViewerGenerator.CreateKML(loProject, loStream))
    End Sub

#End Region

#Region "Map Memory Events"
    'The center of the map has changed.
    Private Sub Map_MapCenterChanged(afLongitude As Double, afLatitude As Double)
        ' Map events can still arrive after ClearData, so the viewer is checked for Nothing. The
        ' map reports longitude first, and the two values are stored separately.
        If moViewer IsNot Nothing Then
            moViewer.CenterLatitude.SetValue(afLatitude)
            moViewer.CenterLongitude.SetValue(afLongitude)
        End If
    End Sub

    'The zoom level of the map has changed.
    Private Sub Map_ZoomChanged(aiLevel As Integer)
        ' The level is written only when it differs from the stored one, avoiding a redundant set.
        If moViewer IsNot Nothing AndAlso aiLevel <> moViewer.MapZoomLevel.GetValue Then
            moViewer.MapZoomLevel.SetValue(aiLevel)
        End If
    End Sub
#End Region

#Region "Results Switcher"
    Private Shared Sub ucResults_FileNameRequested(ByRef asFileName As String) Handles ucResults.FileNameRequested
        ' Shared handler that fills the ByRef argument with a default file name built from the
        ' project title.
        asFileName = ViewerGenerator.CreateFileName(Workspace.Project.Title)
    End Sub
#End Region

End Class
