' Shows the project's files as a list of checkable profiles beside a results view that holds a
' chart and, when selected data can be mapped, a map. Files dropped on either panel are loaded on
' a background loader, whose FileLoaded event may add the new profiles to the chart. Ticking a
' profile, changing a file's section, or project events all update the shared selection set in
' moDataSource and then redraw through ViewerCharts and UpdateVisualization. UpdateData must run
' before Show or any redraw, because it wires the project events and sets moDataSource. ClearData
' unwires those events and drops moDataSource.
Imports LORDATIX
Imports System.IO
Imports DevExpress.XtraBars
Imports LORDATIX.Common
Imports LORDATIX.Profiles
Imports ZaldaTix.Reports
Imports ZaldaTix.Common
Imports LORDATIX.UI.Common
Imports LORDATIX.UI.Win
Imports ZaldaTix.Win.CommonMenus
Imports ZaldaTix.Win
Imports C1.Win.C1Chart
Imports LORDATIX.UI.Charts

Namespace ZaldaTix.WinForms
Friend NotInheritable Class ucViewer
    Inherits IContentControl

#Region "Form"

    ''' <summary>
    ''' Module name passed to Utils.AddTrace so trace lines from this control can be told apart.
    ''' </summary>
    Private Const msModule As String = "ucViewer"

    ''' <summary>
    ''' Ribbon item cached by Initialize; it is enabled only while at least one profile is selected,
    ''' so Initialize must run before Show or UpdateVisualization.
    ''' </summary>
    Private moRibbonItemActionProperties As BarItem
    ''' <summary>
    ''' Read by moThreadedFileOpening_FileLoaded: when True, newly loaded files are only listed and
    ''' their profiles are not charted. A drop on the chart sets it False; a drop on the list sets
    ''' it True.
    ''' </summary>
    Private mbAddingAllProfilesToChart As Boolean
    ''' <summary>
    ''' Selection state shared with the list controls and the chart; it is set in UpdateData and
    ''' cleared in ClearData.
    ''' </summary>
    Private moDataSource As Common.Viewer
    ''' <summary>
    ''' Background file loader; WithEvents lets moThreadedFileOpening_FileLoaded handle its
    ''' FileLoaded event.
    ''' </summary>
    Private WithEvents moThreadedFileOpening As ThreadedFileOpening


    Private Sub ucViewer_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        pnlProfiles.HorizontalScroll.Visible = False
        'Force a vertical scroll bar to always exist.
        pnlProfiles.AutoScroll = True
        lr = New frmStatus
        ' The loader is created here, so files can only be dropped after the control has loaded.
        moThreadedFileOpening = New ThreadedFileOpening

        'Initialize the viewer results window.
        ucResults.Initialize(True, False, False)
        'Force the chart to draw its file name before printing.
        AddHandler ucResults.Chart.DrawChartForPrinting, AddressOf chartProfiles_DrawChartForPrinting
    End Sub

    ''' <summary>
    ''' Handles off the UI thread parsing. Depending on settings, after the file is
    ''' loaded the profiles may be added to the chart.
    ''' </summary>
    Private Sub moThreadedFileOpening_FileLoaded(ByVal sKey As String) _
        Handles moThreadedFileOpening.FileLoaded
        ' The count is checked once, before the loop, so it limits when charting starts, not how
        ' many profiles are added. For example, with 9 profiles selected, a file holding 5
        ' profiles ends with 14 selected. Application.Project.Viewer is the same object that
        ' UpdateData stores in moDataSource.
        If Not mbAddingAllProfilesToChart _
            AndAlso Application.Project.Viewer.SelectedProfiles.Count < 10 Then
            ' Ten is a good number
            Dim oAddToChart As Action(Of String, String) = AddressOf AddProfileToChart
            For Each oPro As Profile In Application.Project.Files(sKey).Profiles.Values
                ' The loader may raise this event off the UI thread. Invoke runs each add on the
                ' UI thread and waits for it to finish before the next profile.
                If InvokeRequired Then
                    Invoke(oAddToChart, sKey, oPro.Key)
                Else
                    oAddToChart(sKey, oPro.Key)
                End If
            Next
            ' Clearing the local delegate has no effect on behaviour.
            oAddToChart = Nothing
        End If
    End Sub

    Private Sub Project_FileAddedHandler(ByVal oFile As LORDATIX.Profiles.File)
        ' BeginInvoke queues the list rebuild on the UI thread without blocking the thread that
        ' raised FileAdded.
        If InvokeRequired Then
            BeginInvoke(New Action(AddressOf LoadProfiles))
        Else
            LoadProfiles()
        End If
    End Sub

    Private Sub Project_DoneAddingFiles()
        ' Runs on the raising thread with no marshalling, unlike Project_FileAddedHandler.
        LoadProfiles()
    End Sub

    Private Sub Files_SectionDataChanged(ByVal sFileKey As String, _
                                         ByVal sSectionKey As String)
        ' Events raised off the UI thread are ignored here, not marshalled, so the chart is
        ' redrawn only for changes made on the UI thread.
        If Not InvokeRequired Then
            If moDataSource.SelectedProfiles.ContainsFile(sFileKey) Then
                ' Redraws only when the changed section is the one currently selected for that
                ' file.
                If moDataSource.SelectedProfiles.GetSectionKey(sFileKey) = sSectionKey Then
                    RedrawFile(sFileKey)
                End If
            End If
        End If
    End Sub

    Private Sub Files_FileDataChanged(ByVal sFileKey As String)
        If Not InvokeRequired Then
            RedrawFile(sFileKey)
        End If
    End Sub

    Private Sub Files_FileRemoved(ByVal sFileKey As String, _
                                  ByVal sSectionKey As String)
        ' The control is fetched before RemoveByKey, which returns nothing, so it can still be
        ' cleared and disposed afterwards. The key works because LoadProfiles names each control
        ' after its file key.
        Dim ctl As ucViewerProfile = TryCast(pnlProfiles.Controls(sFileKey), ucViewerProfile)
        pnlProfiles.Controls.RemoveByKey(sFileKey)
        If ctl IsNot Nothing Then
            ctl.Clear()
            ctl.Dispose()
        End If
        ' Removes every series of the file from the chart, then UpdateVisualization clears the
        ' view if nothing stays selected.
        ViewerCharts.RemoveFileFromChart(sFileKey, ucResults.Chart.Chart)
        UpdateVisualization()
    End Sub

    Private Sub ProfileCheckedChangedHandler(ByVal sFileKey As String, ByVal sProfileKey As String, _
                                             ByVal bSelected As Boolean)
        ' IsProcessing is False while LoadProfiles rebuilds the list and while a drop is being
        ' handled. During those times, check changes do not touch the selection set or the chart.
        If IsProcessing Then
            If bSelected Then
                moDataSource.AddProfile(sFileKey, sProfileKey)
                ViewerCharts.AddSelection(moDataSource.SelectedProfiles(sFileKey, _
                    sProfileKey), ucResults.Chart.Chart)
            Else
                moDataSource.RemoveProfile(sFileKey, sProfileKey)
                ViewerCharts.RemoveProfile(sFileKey, sProfileKey, _
                                           ucResults.Chart.Chart)
            End If
            UpdateVisualization()
        End If
    End Sub

    Private Sub FileSectionChangedHandler(ByVal sFileKey As String, ByVal sSectionKey As String)
        If IsProcessing Then
            ' Every selection of this file moves to the new section, so all of its charted
            ' profiles switch together before the single redraw.
            For Each oSelection As SelectedProfile In moDataSource.SelectedProfiles
                If oSelection.FileKey.GetValue() = sFileKey Then
                    oSelection.SectionKey.SetValue(sSectionKey)
                End If
            Next
            RedrawFile(sFileKey)
        End If
    End Sub

#End Region

#Region "Profiles - Chart"

    Private Sub chartProfiles_DragDrop(ByVal sender As Object, ByVal e As System.Windows.Forms.DragEventArgs) Handles ucResults.DragDrop
        ' DragOver only allows Copy for file drops, so the data here is expected to be an array of
        ' file paths.
        Dim asFiles() As String = CType(e.Data.GetData(DataFormats.FileDrop), Global.System.String())
        Utils.AddTrace(msModule, "chartProfiles_DragDrop", String.Join(", ", asFiles))
        ' Processes pending window messages before the possibly long load starts.
        System.Windows.Forms.Application.DoEvents()
        IsProcessing = False
        ' False means files dropped on the chart get their profiles charted in
        ' moThreadedFileOpening_FileLoaded (see the limit of ten there).
        mbAddingAllProfilesToChart = False
        moThreadedFileOpening.AddFiles(asFiles, ParentForm)
        ' ImportedList is filled by AddFiles; the import dialog appears only when it holds
        ' entries.
        If moThreadedFileOpening.ImportedList.Count <> 0 Then
            Using frmImportFiles As New frmImportFiles(moThreadedFileOpening.ImportedList)
                frmImportFiles.ShowDialogWithDimmer(ParentForm)
            End Using
        End If
        ' Restores event handling that was paused for the whole load and any import dialog.
        IsProcessing = True
    End Sub

    Private Sub chartProfiles_DragOver(ByVal sender As Object, ByVal e As System.Windows.Forms.DragEventArgs) Handles ucResults.DragOver
        If e.Data.GetDataPresent(DataFormats.FileDrop) Then
            e.Effect = DragDropEffects.Copy
        Else
            e.Effect = DragDropEffects.None
        End If
    End Sub

    ''' <summary>
    ''' Force the chart to prepare before printing.
    ''' </summary>
    ''' <param name="chart">The chart to draw.</param>
    Private Sub chartProfiles_DrawChartForPrinting(ByVal chart As ChartEx)
        ' Redraws the chart with the arguments False and True before printing. UpdateData and
        ' PerformAction pass False and False.
        ViewerCharts.DrawChart(chart, False, True)
    End Sub

#End Region

#Region "Profiles - List"

    Private Sub pnlProfiles_DragDrop(ByVal sender As Object, ByVal e As System.Windows.Forms.DragEventArgs) Handles pnlProfiles.DragDrop
        Utils.AddTrace(msModule, "pnlProfiles_DragDrop")
        System.Windows.Forms.Application.DoEvents()
        Dim asFiles() As String = CType(e.Data.GetData(DataFormats.FileDrop), Global.System.String())
        IsProcessing = False
        ' True means files dropped on the list are only listed; their profiles are not added to
        ' the chart.
        mbAddingAllProfilesToChart = True
        moThreadedFileOpening.AddFiles(asFiles, ParentForm)
        If moThreadedFileOpening.ImportedList.Count <> 0 Then
            Using frmImportFiles As New frmImportFiles(moThreadedFileOpening.ImportedList)
                frmImportFiles.ShowDialogWithDimmer(ParentForm)
            End Using
        End If
        IsProcessing = True
    End Sub

    Private Sub pnlProfiles_DragOver(ByVal sender As Object, ByVal e As System.Windows.Forms.DragEventArgs) Handles pnlProfiles.DragOver
        If e.Data.GetDataPresent(DataFormats.FileDrop) Then
            e.Effect = DragDropEffects.Copy
        Else
            e.Effect = DragDropEffects.None
        End If
    End Sub

#End Region

#Region "Viewer"

    Private Sub splitViewer_SplitterMoved(ByVal sender As Object, ByVal e As System.EventArgs) Handles splitViewer.SplitterMoved
        ' Saves the splitter position on every move; UpdateData restores it from the same option.
        Application.Options.ViewerWidth = splitViewer.SplitterPosition
        Application.Options.Save()
    End Sub

    Private Sub Map_DrawMapForPrinting(ByVal map As MapControl)
        DrawMap(map)
    End Sub

    Private Sub Map_ExportToKML(ByVal path As String)
        KML.ToKML(Application.Project, path, AddressOf ViewerGenerator.CreateKML)
    End Sub

    Private Sub Map_ExportToKMZ(ByVal path As String)
        KML.ToKMZ(Application.Project, path, AddressOf ViewerGenerator.CreateKML)
    End Sub

    Private Sub Map_MapCenterChanged(ByVal longitude As Double, ByVal latitude As Double)
        ' The map can still raise events after ClearData has set moDataSource to Nothing, so the
        ' null check is needed.
        If Not moDataSource Is Nothing Then
            moDataSource.CenterLatitude.SetValue(latitude)
            moDataSource.CenterLongitude.SetValue(longitude)
        End If
    End Sub

    Private Sub Map_ZoomChanged(ByVal lZoomlevel As Integer)
        ' Writes the zoom level only when it differs, so a zoom event that repeats the stored
        ' level does not write again.
        If Not moDataSource Is Nothing AndAlso lZoomlevel <> moDataSource.MapZoomLevel.GetValue() Then
            moDataSource.MapZoomLevel.SetValue(lZoomlevel)
        End If
    End Sub

    Private Sub ucResults_FileNameRequested(ByRef sName As String) Handles ucResults.FileNameRequested
        ' Supplies a default file name for the results view, built from the project title.
        sName = ViewerGenerator.CreateFileName(Application.Project.Title)
    End Sub
#End Region

#Region "Control"

    Friend Overrides Sub Initialize(ByVal ctlRibbon As Ribbon.RibbonControl)
        MyBase.Initialize(ctlRibbon)
        ' Cached here because Show and UpdateVisualization switch it on and off according to the
        ' selection count.
        moRibbonItemActionProperties = ctlRibbon.Items(eRibbonPage.Viewer.Action)
    End Sub

#Region "Add Profile"

    Private Sub AddProfileToChart(ByVal sFileKey As String, ByVal sProfileKey As String)
        ' Used by the file loader, which passes one profile at a time. Each call updates the
        ' selection, the chart and the map, with no painting suspended.
        moDataSource.AddProfile(sFileKey, sProfileKey)
        ViewerCharts.AddSelection(moDataSource.SelectedProfiles(sFileKey, _
            sProfileKey), ucResults.Chart.Chart)
        UpdateVisualization()
    End Sub

#End Region

#Region "Show & Hide"

    Friend Overrides Sub Hide()
        Visible = False
        Enabled = False

        ' Handlers are removed only when the map is showing, matching InitializeMap, which
        ' attaches them only when it turns the map on. This way each map gets one set of handlers.
        If ucResults.Chart.MapVisible Then
            ' Remove the events on the map control.
            RemoveHandler ucResults.Map.ZoomChanged, AddressOf Map_ZoomChanged
            RemoveHandler ucResults.Map.MapCenterChanged, AddressOf Map_MapCenterChanged
            RemoveHandler ucResults.Map.DrawMapForPrinting, AddressOf Map_DrawMapForPrinting
            RemoveHandler ucResults.Map.ExportToKML, AddressOf Map_ExportToKML
            RemoveHandler ucResults.Map.ExportToKMZ, AddressOf Map_ExportToKMZ

            ' Remove the image from the map control.
            ucResults.Map.BackgroundImage = Nothing

            ' Detach the map control.
            ucResults.DetachMap()
        End If
    End Sub

    Friend Overrides Sub Show(ByVal oRibbon As Ribbon.RibbonControl)
        Enabled = True
        oRibbon.Items(eRibbonPage.Viewer.ViewerFolder).Enabled = True
        oRibbon.Items(eRibbonPage.Viewer.View).Enabled = True
        oRibbon.Items(eRibbonPage.Viewer.Viewer).Enabled = True
        oRibbon.Items(eRibbonPage.Viewer.Home).Enabled = True
        oRibbon.Items(eRibbonPage.Home.File).Enabled = True
        ' Set before Visible becomes True because UpdateVisualization changes this item only while
        ' the control is visible.
        moRibbonItemActionProperties.Enabled = moDataSource.SelectedProfiles.Count > 0
        ' InitializeMap switches the map on or off and clears its overlays; DrawMap then redraws
        ' onto the cleared map.
        InitializeMap()
        DrawMap(ucResults.Map)
        Visible = True
    End Sub

#End Region

#Region "Load & Initialize"

    Private Sub LoadProfiles()
        'Do not start adding files just yet.
        IsProcessing = False
        'Clear all profiles from view.
        pnlProfiles.SuspendLayout()
        ' Each old control is cleared before Utils.ClearControls removes the controls from the
        ' panel.
        For Each ctl As ucViewerProfile In pnlProfiles.Controls
            ctl.Clear()
        Next
        Utils.ClearControls(pnlProfiles.Controls)

        For Each oFile As LORDATIX.Profiles.File In Application.Project.Files
            Dim ctlProfile As New ucViewerProfile(oFile, moDataSource.SelectedProfiles)
            ' Naming the control with the file key lets Files_FileRemoved find and remove it by
            ' key.
            ctlProfile.Name = oFile.Key.GetValue
            ctlProfile.Dock = DockStyle.Top
            AddHandler ctlProfile.ProfileCheckedChanged, AddressOf ProfileCheckedChangedHandler
            AddHandler ctlProfile.FileSectionChanged, AddressOf FileSectionChangedHandler
            pnlProfiles.Controls.Add(ctlProfile)
            ' Top-docked controls are laid out from the highest child index down. Putting each new
            ' control at index 0 makes it dock last, so files appear top to bottom in project
            ' order.
            pnlProfiles.Controls.SetChildIndex(ctlProfile, 0)
        Next
        pnlProfiles.ResumeLayout()
        IsProcessing = True
    End Sub

    ''' <summary>
    ''' The two Select cases add only profiles that are not yet selected. ClearSelection resets
    ''' everything and then makes each list control update its check boxes from the now empty set.
    ''' </summary>
    Friend Overrides Sub PerformAction(ByVal eFunctionality As eAction)
        Select Case eFunctionality
            Case eAction.SelectAll
                ' Add all profiles.
                AddSelections()
            Case eAction.SelectCenter
                ' Add all profiles with type "center".
                AddSelections(eChannelType.Center)
            Case eAction.ClearSelection
                ' Clear the selected profiles.
                moDataSource.SelectedProfiles.Clear()
                ' Redraws the chart with nothing selected, before UpdateVisualization clears the
                ' results view.
                ViewerCharts.DrawChart(ucResults.Chart.Chart, False, False)
                UpdateVisualization()
                For Each ctl As ucViewerProfile In pnlProfiles.Controls
                    ctl.UpdateSelections(moDataSource.SelectedProfiles)
                Next
            Case eAction.SelectLeft
                'Add all profiles with type "left".
                AddSelections(eChannelType.Left)
            Case eAction.SelectRight
                'Add all profiles with type "right".
                AddSelections(eChannelType.Right)
        End Select
    End Sub

    Private Sub AddSelections()
        ' Painting is suspended so the chart is not redrawn once for every profile added in the
        ' loops.
        ucResults.Chart.Chart.SuspendPainting()
        For Each oFile As LORDATIX.Profiles.File In Application.Project.Files
            For Each oChannel As Profile In oFile.Profiles.Values
                ' Profiles that are already selected are skipped, so the selection set and the
                ' chart get no duplicates.
                If Not moDataSource.SelectedProfiles.Contains(oFile.Key.GetValue(), oChannel.Key) Then
                    moDataSource.AddProfile(oFile.Key.GetValue(), oChannel.Key)
                    ViewerCharts.AddSelection(moDataSource.SelectedProfiles(oFile.Key.GetValue(), oChannel.Key), _
                        ucResults.Chart.Chart)
                End If
            Next
        Next
        ucResults.Chart.Chart.ResumePainting()
        UpdateVisualization()
        ' The list controls are told afterwards so their check boxes match the selections made
        ' here.
        For Each ctlProfile As ucViewerProfile In pnlProfiles.Controls
            ctlProfile.UpdateSelections(moDataSource.SelectedProfiles)
        Next
    End Sub

    Private Sub AddSelections(ByVal eType As eChannelType)
        ucResults.Chart.Chart.SuspendPainting()
        For Each oFile As LORDATIX.Profiles.File In Application.Project.Files
            For Each oChannel As Profile In oFile.Profiles.Values
                ' Only profiles whose channel type equals eType are added. For example,
                ' eChannelType.Left adds left channels from every file and leaves any existing
                ' selections in place.
                If oChannel.Type.GetValue() = eType AndAlso _
                    Not moDataSource.SelectedProfiles.Contains( _
                        oFile.Key.GetValue(), oChannel.Key) Then
                    moDataSource.AddProfile(oFile.Key.GetValue(), oChannel.Key)
                    ViewerCharts.AddSelection(moDataSource.SelectedProfiles( _
                        oFile.Key.GetValue(), oChannel.Key), ucResults.Chart.Chart)
                End If
            Next
        Next
        ucResults.Chart.Chart.ResumePainting()
        UpdateVisualization()
        For Each ctlProfile As ucViewerProfile In pnlProfiles.Controls
            ctlProfile.UpdateSelections(moDataSource.SelectedProfiles)
        Next
    End Sub

    Private Sub RedrawFile(ByVal sFileKey As String)
        ucResults.Chart.Chart.SuspendPainting()
        ' Rebuilds the chart series for the whole file and reformats both axis annotations while
        ' painting is suspended, so they show as one repaint.
        ViewerCharts.UpdateSelection(Application.Project.Files(sFileKey), ucResults.Chart.Chart)
        UpdateVisualization()
        ucResults.Chart.Chart.FormatAxisAnnotation(AxisIdEnum.X)
        ucResults.Chart.Chart.FormatAxisAnnotation(AxisIdEnum.Y)
        ucResults.Chart.Chart.ResumePainting()
    End Sub

    ''' <summary>
    ''' Updates the chart and map based on the current selections.
    ''' </summary>
    Private Sub UpdateVisualization()
        ' With nothing selected, the results view is cleared and the action item is disabled.
        ' Otherwise the axis ranges are recomputed and auto-scaled to fit the current selections.
        If moDataSource.SelectedProfiles.Count = 0 Then
            ucResults.Clear()
            If Visible Then moRibbonItemActionProperties.Enabled = False
        Else
            ucResults.Chart.UpdateDefaultAxisRanges(False)
            ucResults.Chart.AutoScaleAxes(True)
            If Visible Then
                moRibbonItemActionProperties.Enabled = True
            End If
        End If

        ' The map is rebuilt only while the control is visible; Show calls InitializeMap and
        ' DrawMap again when it becomes visible.
        If Visible Then
            InitializeMap()
            DrawMap(ucResults.Map)

            If ucResults.Chart.MapVisible Then
                ' Clear out the cursors and selections.
                ' This will disable arrow navigation and push-pin snapping
                ' until we re-draw more cursors or selections.
                ucResults.Map.Cursors.Clear()

                ' Update the map with nav data.
                MapUtils.AddNavigationItems(ucResults.Map, moDataSource.SelectedProfiles)
            End If
        End If
    End Sub

    Private Sub InitializeMap()
        ' A map is shown only when the selected profiles have data that can be mapped.
        If moDataSource.SelectedProfiles.HasMappableData(Application.Project.Files) Then
            ' Re-initializing the results view with the map and attaching the handlers happens
            ' only on the switch from chart-only to map, so handlers are not attached twice.
            If ucResults.Chart.MapVisible = False Then
                ' Initialize the control with the map visible.
                ucResults.Initialize(True, True, False)

                ' Add the events to the map control.
                AddHandler ucResults.Map.ZoomChanged, AddressOf Map_ZoomChanged
                AddHandler ucResults.Map.MapCenterChanged, AddressOf Map_MapCenterChanged
                AddHandler ucResults.Map.DrawMapForPrinting, AddressOf Map_DrawMapForPrinting
                AddHandler ucResults.Map.ExportToKML, AddressOf Map_ExportToKML
                AddHandler ucResults.Map.ExportToKMZ, AddressOf Map_ExportToKMZ
            End If

            ' Overlays are cleared on every call so DrawMap can redraw them from the current
            ' selections.
            ucResults.Map.ClearOverlays()
            ' Clear out the cursors and selections.
            ' This will disable arrow navigation and push-pin snapping
            ' until we re-draw more cursors or selections.
            ucResults.Map.Cursors.Clear()
        Else
            ' Either chart only or no selections.
            ucResults.Initialize(True, False, False)
        End If
    End Sub

    Private Sub DrawMap(ByVal map As MapControl)
        ' Nothing is drawn when no selected data can be mapped, which matches InitializeMap
        ' showing the chart only in that case.
        If moDataSource.SelectedProfiles.HasMappableData(Application.Project.Files) Then
            ' SetDefaultLocation receives the stored center properties and runs before SetView
            ' reads them, so SetView uses any values it sets.
            MapUtils.SetDefaultLocation(moDataSource.SelectedProfiles, _
                moDataSource.CenterLatitude, moDataSource.CenterLongitude)
            map.SetView(moDataSource.MapZoomLevel.GetValue(), moDataSource.CenterLatitude.GetValue(), _
                moDataSource.CenterLongitude.GetValue())

            For Each oSelection As SelectedProfile In moDataSource.SelectedProfiles
                ' Each selection is expanded against the project files; only sections with a route
                ' are drawn as map lines.
                Dim oExpandedSelection As ExpandedSelection = oSelection.Expand(Application.Project.Files.AsReadOnlyDictionary())
                If Not oExpandedSelection.Section.Route Is Nothing Then
                    MapUtils.DrawSection(oExpandedSelection.Section)
                End If
            Next
            MapUtils.DrawStartStop(map, moDataSource.SelectedProfiles)
            ' Events are drawn only when the project's ShowEvents option is on.
            If Application.Project.ShowEvents.GetValue() Then
                MapUtils.DrawEvents(map, moDataSource.SelectedProfiles, False)
            End If
            MapUtils.AddNavigationItems(map, moDataSource.SelectedProfiles)
        End If
    End Sub

    Friend Overrides Sub ClearData()
        ' Unhooks the project events so the project no longer calls into this control, whose
        ' moDataSource is about to become Nothing.
        RemoveHandler Application.Project.DoneAddingFiles, AddressOf Project_DoneAddingFiles
        RemoveHandler Application.Project.FileAdded, AddressOf Project_FileAddedHandler
        RemoveHandler Application.Project.Files.SectionDataChanged, AddressOf Files_SectionDataChanged
        RemoveHandler Application.Project.Files.FileRemoved, AddressOf Files_FileRemoved
        RemoveHandler Application.Project.Files.FileDataChanged, AddressOf Files_FileDataChanged

        ucResults.Clear()

        For Each ctl As ucViewerProfile In pnlProfiles.Controls
            ctl.Clear()
        Next
        Utils.ClearControls(pnlProfiles.Controls)

        ' After this, UpdateData must run before Show or any redraw, since those read
        ' moDataSource.
        moDataSource = Nothing
    End Sub

    Friend Overrides Sub UpdateData()
        'Clear any events
        RemoveHandler Application.Project.DoneAddingFiles, AddressOf Project_DoneAddingFiles
        RemoveHandler Application.Project.FileAdded, AddressOf Project_FileAddedHandler
        RemoveHandler Application.Project.Files.FileRemoved, AddressOf Files_FileRemoved
        RemoveHandler Application.Project.Files.FileDataChanged, AddressOf Files_FileDataChanged
        RemoveHandler Application.Project.Files.SectionDataChanged, AddressOf Files_SectionDataChanged

        'Add new events
        AddHandler Application.Project.Files.FileDataChanged, AddressOf Files_FileDataChanged
        AddHandler Application.Project.DoneAddingFiles, AddressOf Project_DoneAddingFiles
        AddHandler Application.Project.FileAdded, AddressOf Project_FileAddedHandler
        AddHandler Application.Project.Files.FileRemoved, AddressOf Files_FileRemoved
        AddHandler Application.Project.Files.SectionDataChanged, AddressOf Files_SectionDataChanged
        ' Must be set before LoadProfiles, which passes moDataSource.SelectedProfiles to each list
        ' control.
        moDataSource = Application.Project.Viewer
        splitViewer.SplitterPosition = Application.Options.ViewerWidth
        LoadProfiles()

        ' Redraws the chart from the restored selections, then brings the axes, the action item
        ' and the map up to date.
        ViewerCharts.DrawChart(ucResults.Chart.Chart, False, False)
        UpdateVisualization()
    End Sub

    Friend Overrides Sub UpdateLanguage()
        ' Each list control updates its own text, then the results view updates its strings.
        For Each ctl As ucViewerProfile In pnlProfiles.Controls
            ctl.UpdateLanguage()
        Next
        ucResults.UpdateStrings()
    End Sub

#End Region

#End Region

End Class
End Namespace
