' Shows the event markers of the project's current editor file in an editable grid and mirrors
' them on the results chart and, when one is available, the map, keeping all three in step.
' UpdateData resolves the file from the editor's file key, sets the grid input masks and calls
' LoadEvents to rebuild the bound table. Add, remove, paste and cell edits change
' moFile.EventMarkers first, write a history item, then redraw the chart and map. The Ready flag
' is shared state: code sets it False around its own grid writes so the CellValueChanged handler
' ignores them. Show and Hide are paired, adding and removing the results switcher's chart and map
' handlers.
Imports DevExpress.XtraBars
Imports DevExpress.XtraBars.Ribbon
Imports DevExpress.XtraGrid.Views.Base
Imports DevExpress.XtraGrid.Views.Grid
Imports ZaldaTix.Common
Imports ZaldaTix.Common.TableColumns
Imports ZaldaTix.Languages
Imports ZaldaTix.Reports.Events
Imports System.IO
Imports System.Xml

''' <summary>
''' Grid columns are addressed by position: column 0 is hidden, 1 is location, 2 latitude, 3
''' longitude and 4 the event name, while the row key is read by column name.
''' </summary>
Friend NotInheritable Class ucEditorEvents

  ''' <summary>
  ''' Copy and paste go through this view model's commands; UpdateData hands it the same file and
  ''' unit information the grid uses.
  ''' </summary>
  Private ReadOnly _eventsVM As ZaldaTix.Wpf.Editor.EventsViewModel

  ''' <summary>
  ''' Nothing when the editor has no file key; set by UpdateData and cleared by ClearData.
  ''' </summary>
  Private moFile As LORDATIX.Profiles.DataFile
  Private moEditor As ZaldaTix.Common.Editor
  ''' <summary>
  ''' Table bound to grdEvents; each LoadEvents builds a replacement and disposes the previous one.
  ''' </summary>
  Private moEventsTable As DataTable

  ''' <summary>
  ''' Last map right-click position, with X holding longitude and Y latitude, read when Add is
  ''' chosen from the map menu.
  ''' </summary>
  Private moMouseGeoCoordinates As LORDATIX.PointD

  Friend WithEvents ResultsSwitcher As ucResultsSwitcher

  Private ReadOnly mnuMap As ContextMenuStrip
  Private ReadOnly mnuMapAddEvent As ToolStripMenuItem
  Private ReadOnly mnuMapRemoveEvent As ToolStripMenuItem

  Private ReadOnly mnuGrid As ContextMenuStrip
  Private ReadOnly mnuGridAddEvent As ToolStripMenuItem
  Private ReadOnly mnuGridRemoveEvent As ToolStripMenuItem

  Private ReadOnly mnuGridCopyWithHeaders As ToolStripMenuItem
  Private ReadOnly mnuGridCopyWithoutHeaders As ToolStripMenuItem
  Private ReadOnly mnuGridPaste As ToolStripMenuItem
  Private ReadOnly mnuGridZoomToEvent As ToolStripMenuItem

  Private ReadOnly _tbbAddEvent As BarButtonItem
  Private ReadOnly _tbbPasteEvents As BarButtonItem
  Private ReadOnly lblEventLimit As Label
  Private ReadOnly _txtLocation As DevExpress.XtraEditors.Repository.RepositoryItemTextEdit

  ''' <summary>
  ''' Supplies the export file name, for example "Survey - Editor - Events" for a project titled
  ''' Survey.
  ''' </summary>
  Private Shared Sub ResultsSwitcher_FileNameRequested(ByRef asPath As String) Handles ResultsSwitcher.FileNameRequested
    asPath = Workspace.Project.Title & " - " & Strings.Editor & " - " & Strings.Events
  End Sub

  ''' <summary>
  ''' Draws the profile chart for printing, then draws the events on top of it.
  ''' </summary>
  Private Sub Chart_DrawChartForPrinting(aoChart As LORDATIX.UI.Win.ChartEx)
    Dim loReportChart As New ZaldaTix.Reports.EditorProfileChart
    loReportChart.Draw(moFile, aoChart, True)

    'Added to fix missing history changes on the chart after previous update.
    ZaldaTix.Reports.EditorCharts.DrawEventsChart(moFile, aoChart)
  End Sub

  ''' <summary>
  ''' A blank or whitespace-only name adds nothing; otherwise a generic marker is added to the file,
  ''' and Ready stays False while AddEvent writes to the grid.
  ''' </summary>
  Private Sub AddEvent_Click(ByVal sender As Object, ByVal e As EventArgs)
    Dim lsEvent As String
    Using loDlg As New InputDialog
      lsEvent = loDlg.InputBox(Me.ParentForm, Strings.NewEvent, Strings.ZaldaTix, "").Trim
    End Using

    If (lsEvent.Length > 0) Then
      Me.Ready = False

      Dim loEventMarker As New LORDATIX.Profiles.EventMarker
      loEventMarker.Text.SetValue(lsEvent)
      loEventMarker.Type.SetValue(LORDATIX.Profiles.eEventType.Generic)
      ' The marker must be in the file's collection before AddEvent, which sorts the collection
      ' and adds the grid row.
      moFile.EventMarkers.Add(loEventMarker)

      AddEvent(loEventMarker)

      Me.Ready = True
    End If
  End Sub

  Private Sub RemoveEvent_Click(ByVal sender As Object, ByVal e As EventArgs)
    RemoveEvents()
  End Sub


  ''' <summary>
  ''' Builds the ribbon buttons, both context menus, the limit label and the location editor in
  ''' code, then wires the handlers. The ribbon Add and grid Add share AddEvent_Click; the ribbon
  ''' Paste and grid Paste share PasteEvents_Click.
  ''' </summary>
  Public Sub New()
    Me.InitializeComponent()

    Me.gvEvents.OptionsSelection.EnableAppearanceFocusedRow = True
    ' Multi-select lets RemoveEvents remove several rows in one action.
    Me.gvEvents.OptionsSelection.MultiSelect = True

    _eventsVM = New ZaldaTix.Wpf.Editor.EventsViewModel()

    _tbbAddEvent = New BarButtonItem()
    _tbbAddEvent.Glyph = My.Resources.Add_32
    _tbbAddEvent.RibbonStyle = RibbonItemStyles.Large
    _tbbPasteEvents = New BarButtonItem()
    _tbbPasteEvents.Glyph = My.Resources.Paste_32
    _tbbPasteEvents.RibbonStyle = RibbonItemStyles.Large

#Region " Context Menus "

    'Grid Context Menu
    Me.mnuGrid = New ContextMenuStrip()
    mnuGrid.ShowCheckMargin = False '//DX
    mnuGrid.ShowImageMargin = False

    Me.mnuGridAddEvent = New ToolStripMenuItem()
    Me.mnuGridRemoveEvent = New ToolStripMenuItem()
    Me.mnuGridCopyWithHeaders = New ToolStripMenuItem()
    Me.mnuGridCopyWithoutHeaders = New ToolStripMenuItem()
    Me.mnuGridPaste = New ToolStripMenuItem()
    Me.mnuGridZoomToEvent = New ToolStripMenuItem()
#End Region

    ' Grid menu order: Add, Remove, Show on map, separator, then the two copy items and Paste.
    mnuGrid.Items.Add(Me.mnuGridAddEvent)
    mnuGrid.Items.Add(Me.mnuGridRemoveEvent)
    mnuGrid.Items.Add(Me.mnuGridZoomToEvent)
    mnuGrid.Items.Add(New ToolStripSeparator())
    mnuGrid.Items.Add(mnuGridCopyWithHeaders)
    mnuGrid.Items.Add(mnuGridCopyWithoutHeaders)
    mnuGrid.Items.Add(mnuGridPaste)

    'Map Context Menu
    Me.mnuMap = New ContextMenuStrip()

    Me.mnuMapAddEvent = New ToolStripMenuItem()
    Me.mnuMapAddEvent.Image = My.Resources.EditorAddEvent_16

    Me.mnuMapRemoveEvent = New ToolStripMenuItem()
    Me.mnuMapRemoveEvent.Image = My.Resources.EditorRemoveEvent_16

    mnuMap.Items.Add(mnuMapAddEvent)
    mnuMap.Items.Add(mnuMapRemoveEvent)

    'Add Only 5000 Event Warning Label
    lblEventLimit = New Label
    ' The label is docked at the top and made visible only by EnableControls when the file holds
    ' more than 5000 markers.
    lblEventLimit.BackColor = System.Drawing.SystemColors.Info
    lblEventLimit.ForeColor = System.Drawing.SystemColors.InfoText
    lblEventLimit.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
    lblEventLimit.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
    lblEventLimit.Dock = System.Windows.Forms.DockStyle.Top
    lblEventLimit.Margin = New System.Windows.Forms.Padding(0, 0, 0, 4)
    lblEventLimit.Text = "Only the first 5000 events will be shown on the chart."
    Me.Controls.Add(lblEventLimit)

    'Custom Grid Editor for Textbox
    _txtLocation = New DevExpress.XtraEditors.Repository.RepositoryItemTextEdit()
    ' Its edit mask depends on the distance unit and is set in UpdateData; LoadEvents attaches
    ' this editor to column 1.
    _txtLocation.AllowNullInput = DevExpress.Utils.DefaultBoolean.False
    _txtLocation.AutoHeight = False
    _txtLocation.Mask.AutoComplete = DevExpress.XtraEditors.Mask.AutoCompleteType.None
    _txtLocation.Mask.MaskType = DevExpress.XtraEditors.Mask.MaskType.RegEx
    _txtLocation.Mask.ShowPlaceHolders = False
    _txtLocation.Mask.UseMaskAsDisplayFormat = True
    _txtLocation.MaxLength = 11 'Make space for the - on a longer number. AutoHeight Must be set to False.

    ' Handlers are added here, not with Handles, because these items are created in code.
    AddHandler _tbbAddEvent.ItemClick, AddressOf AddEvent_Click
    AddHandler _tbbPasteEvents.ItemClick, AddressOf PasteEvents_Click

    AddHandler mnuGridAddEvent.Click, AddressOf AddEvent_Click
    AddHandler mnuGridRemoveEvent.Click, AddressOf RemoveEvent_Click

    AddHandler mnuGridCopyWithHeaders.Click, AddressOf mnuGridCopyWithHeaders_Click
    AddHandler mnuGridCopyWithoutHeaders.Click, AddressOf mnuGridCopyWithoutHeaders_Click
    AddHandler mnuGridPaste.Click, AddressOf PasteEvents_Click
    AddHandler mnuGridZoomToEvent.Click, AddressOf mnuGridZoomToEvent_Click

    AddHandler mnuMapAddEvent.Click, AddressOf mnuMapAddEvent_Click
    AddHandler mnuMapRemoveEvent.Click, AddressOf mnuMapRemoveEvent_Click
  End Sub

#Region " Form Level Events "

  ''' <summary>
  ''' Add is enabled only when a file is loaded. The label shows only above 5000 markers: 5000 keeps
  ''' it hidden, 5001 shows it.
  ''' </summary>
  Private Sub EnableControls()
    Me._tbbAddEvent.Enabled = (moFile IsNot Nothing)

    If (moFile IsNot Nothing AndAlso moFile.EventMarkers.Count > 5000) Then
      lblEventLimit.Visible = True
    Else
      lblEventLimit.Visible = False
    End If

  End Sub

  ''' <summary>
  ''' This mirrors Show, which adds the map handlers only when there is a map (none where WPF
  ''' cannot load).
  ''' </summary>
  Public Overrides Sub Hide()
    ' The handlers are removed only when the control was visible, matching Show, which adds them
    ' only when it was hidden, so neither side runs twice. The ribbon buttons are hidden in every
    ' case.
    If Me.Visible Then
      RemoveHandler ResultsSwitcher.Chart.DrawChartForPrinting, AddressOf Chart_DrawChartForPrinting
      If ResultsSwitcher.HasMap Then
        RemoveHandler Me.ResultsSwitcher.Map.ContextMenuRequest, AddressOf Map_ContextMenuRequest
        RemoveHandler Me.ResultsSwitcher.Map.ExportToKML, AddressOf Map_ExportToKML
        RemoveHandler Me.ResultsSwitcher.Map.ExportToKMZ, AddressOf Map_ExportToKMZ
      End If

      Me.Visible = False
    End If

    _tbbAddEvent.Visibility = BarItemVisibility.Never
    _tbbPasteEvents.Visibility = BarItemVisibility.Never
  End Sub

  ''' <summary>
  ''' Does its setup only when hidden, so repeated calls add no duplicate handlers. It redraws the
  ''' map and chart, moves the shared results switcher into this control beneath the grid and shows
  ''' the ribbon buttons. EnableControls runs on every call.
  ''' </summary>
  Public Overloads Sub Show(ByVal aGroup As RibbonPageGroup)
    If Not Me.Visible Then
      If ResultsSwitcher.HasMap Then DrawMap()
      If ResultsSwitcher.HasMap Then
        AddHandler Me.ResultsSwitcher.Map.ContextMenuRequest, AddressOf Map_ContextMenuRequest
        AddHandler Me.ResultsSwitcher.Map.ExportToKML, AddressOf Map_ExportToKML
        AddHandler Me.ResultsSwitcher.Map.ExportToKMZ, AddressOf Map_ExportToKMZ
      End If
      AddHandler ResultsSwitcher.Chart.DrawChartForPrinting, AddressOf Chart_DrawChartForPrinting
      ZaldaTix.Reports.EditorCharts.DrawEventsChart(moFile, ResultsSwitcher.Chart.Chart)

      Me.Controls.Add(ResultsSwitcher)
      ' Fills the space below the grid with a 2-pixel gap: with the grid at Top 30 and Height 200
      ' in a control 600 high, the switcher gets Top 232 and Height 368.
      ResultsSwitcher.SetBounds(grdEvents.Left, grdEvents.Top + grdEvents.Height + 2, grdEvents.Width, Me.Height - grdEvents.Top - grdEvents.Height - 2)
      ResultsSwitcher.Anchor = AnchorStyles.Left Or AnchorStyles.Top Or AnchorStyles.Right Or AnchorStyles.Bottom
      aGroup.Visible = True

      _tbbAddEvent.Visibility = BarItemVisibility.Always
      _tbbPasteEvents.Visibility = BarItemVisibility.Always

      Me.Visible = True
    End If

    EnableControls()

  End Sub

  ''' <summary>
  ''' Places both ribbon buttons in the group keyed "editor" on the first ribbon page.
  ''' </summary>
  Public Overrides Sub Initialize(ByVal aoRibbon As RibbonControl)
    Dim loGroup = aoRibbon.Pages(0).Groups("editor")
    loGroup.ItemLinks.Add(Me._tbbAddEvent)
    loGroup.ItemLinks.Add(Me._tbbPasteEvents)
  End Sub

  ''' <summary>
  ''' Drops every reference to the file and editor, unbinds the grid before disposing the table, and
  ''' clears the results switcher.
  ''' </summary>
  Public Overrides Sub ClearData()
    If Me.ResultsSwitcher IsNot Nothing Then
      Me.ResultsSwitcher.Clear()
    End If

    Me.grdEvents.DataSource = Nothing
    moEditor = Nothing
    moFile = Nothing
    If moEventsTable IsNot Nothing Then
      moEventsTable.Clear()
      moEventsTable.Dispose()
      moEventsTable = Nothing
    End If
  End Sub

  ''' <summary>
  ''' Does nothing while Ready is False, so a reload cannot start in the middle of an add or a cell
  ''' edit.
  ''' </summary>
  Public Overrides Sub UpdateData()
    If Me.Ready Then
      Dim lsMask As String = Nothing

      'Reload data.
      moEditor = Workspace.Project.Editor
      ' An empty file key means no file is open: the grid is unbound and the table emptied, but
      ' not disposed.
      If moEditor.FileKey.Length = 0 Then
        moFile = Nothing
      Else
        moFile = Workspace.Project.Files.Item(moEditor.FileKey.GetValue)
      End If

      ' The view model gets the file even when it is Nothing, so its copy and paste commands work
      ' on whatever file the grid shows.
      _eventsVM.DataFile = moFile 'File to use in UI
      _eventsVM.UnitInformation = Workspace.Project.CreateUnitInfo()

      If moFile Is Nothing Then
        If ResultsSwitcher IsNot Nothing Then
          ResultsSwitcher.Clear()
        End If
        Me.grdEvents.DataSource = Nothing
        If moEventsTable IsNot Nothing Then
          moEventsTable.Clear()
        End If
      Else

#Region " Regex Grid Masks Here "

        ' The masks use the locale decimal separator. Mileposts, feet and meters allow up to 3
        ' integer digits and 1 to 6 decimals; kilometers allow 6 and 2; miles 6 and 3. For
        ' example, in kilometers "-123456.78" is accepted but a third decimal is not. Any other
        ' unit leaves lsMask as Nothing, and that is what gets assigned.
        If (Workspace.Project.UsingMileposts.GetValue) Then
          lsMask = "-?\d{0,3}(\R.\d{1,6})?"
        Else
          Dim loUnit = moFile.Distance.Unit
          Select Case loUnit.ID
            Case LORDATIX.Units.eUnit.Kilometers
              lsMask = "-?\d{0,6}(\R.\d{1,2})?"
            Case LORDATIX.Units.eUnit.Miles
              lsMask = "-?\d{0,6}(\R.\d{1,3})?"
            Case LORDATIX.Units.eUnit.Feet
              lsMask = "-?\d{0,3}(\R.\d{1,6})?"
            Case LORDATIX.Units.eUnit.Meters
              lsMask = "-?\d{0,3}(\R.\d{1,6})?"
          End Select
        End If

        'Location Grid
        _txtLocation.Mask.EditMask = lsMask

        ' Latitude allows up to 2 integer digits and longitude up to 3, each with up to 6
        ' decimals, as in "-45.123456".
        lsMask = "-?\d{0,2}(\R.\d{1,6})?"
        Me.txtLatitude.Mask.EditMask = lsMask

        lsMask = "-?\d{0,3}(\R.\d{1,6})?"
        Me.txtLongitude.Mask.EditMask = lsMask

#End Region

        Me.LoadEvents()
      End If

      ' Only when visible, because Show calls EnableControls itself.
      If Me.Visible Then
        EnableControls()
      End If
    End If
  End Sub

  Public Overrides Sub UpdateLanguage()
    _tbbAddEvent.Caption = Strings.Add
    _tbbPasteEvents.Caption = Strings.Paste

    mnuGridAddEvent.Text = Strings.Add
    ' "Remove" and "Show on map" are fixed text and do not change with the language.
    mnuGridRemoveEvent.Text = "Remove"
    mnuGridCopyWithHeaders.Text = Strings.GridCopyToClipboard
    mnuGridCopyWithoutHeaders.Text = Strings.GridCopyToClipboardNoHeaders
    mnuGridPaste.Text = Strings.Paste
    mnuGridZoomToEvent.Text = "Show on map"

    mnuMapAddEvent.Text = Strings.AddEvent
    mnuMapRemoveEvent.Text = Strings.RemoveEvent

    If Me.ResultsSwitcher IsNot Nothing Then
      Me.ResultsSwitcher.UpdateStrings()
    End If

    gvEvents.BestFitColumns()
  End Sub

  ''' <summary>
  ''' Builds a new table from moFile, binds it, then configures the columns by position. Column 1 is
  ''' sorted ascending, so rows follow location order rather than insertion order.
  ''' </summary>
  Private Sub LoadEvents()
    Dim loOldTable = moEventsTable

    moEventsTable = CreateEventsTable(moFile)

    Me.grdEvents.DataSource = moEventsTable
    gvEvents.Columns(0).Visible = False
    gvEvents.Columns(1).BestFit()
    gvEvents.Columns(1).ColumnEdit = _txtLocation
    gvEvents.Columns(1).SortOrder = DevExpress.Data.ColumnSortOrder.Ascending

    gvEvents.Columns(2).BestFit()
    gvEvents.Columns(2).ColumnEdit = txtLatitude

    gvEvents.Columns(3).BestFit()
    gvEvents.Columns(3).ColumnEdit = txtLongitude

    grdEvents.UpdateColumnFormats()

    gvEvents.BestFitColumns()

    ' The old table is disposed only after the grid has been bound to the new one, so the grid is
    ' never left bound to a disposed table.
    If loOldTable IsNot Nothing Then
      loOldTable.Dispose()
    End If

    ' The map and chart are redrawn only while visible; Show redraws them when the control
    ' appears.
    If Me.Visible Then
      If ResultsSwitcher.HasMap Then DrawMap()

      ZaldaTix.Reports.EditorCharts.DrawEventsChart(moFile, ResultsSwitcher.Chart.Chart)
    End If
  End Sub

  ''' <summary>
  ''' Overlays are always cleared first, so a file with no mappable data leaves the map empty rather
  ''' than showing the previous file.
  ''' </summary>
  Private Sub DrawMap()
    ResultsSwitcher.Map.ClearOverlays()
    ' Draws the start and stop markers, then the route and total section when a route exists, and
    ' finally the events.
    If (moFile IsNot Nothing AndAlso moFile.HasMappableData) Then
      MapUtils.DrawStartStop(ResultsSwitcher.Map, moFile)

      If moFile.HasRoute Then
        MapUtils.DrawFileRoute(moFile.RouteCoordinateX.GetValues(), moFile.RouteCoordinateY.GetValues(), System.Windows.Media.Brushes.DarkGray)
        MapUtils.DrawSection(moFile.Sections.TotalSection)
      End If

      MapUtils.DrawEvents(Me.ResultsSwitcher.Map, moFile)
    End If
  End Sub

  ''' <summary>
  ''' Expects the marker to be in moFile.EventMarkers already. It logs history, sorts, appends the
  ''' row inside Begin/EndUpdate, focuses the row, redraws, and refreshes the limit label.
  ''' </summary>
  Private Sub AddEvent(ByVal aoEvent As LORDATIX.Profiles.EventMarker)
    'Add to Grid
    moFile.AddHistoryItem(String.Format("Event '{0}' added.", aoEvent.Text.GetValue))

    moFile.EventMarkers.Sort() 'This will force the new event to be index based when added

    gvEvents.BeginUpdate()

    AddEventToTable(moEventsTable, moFile, aoEvent)

    gvEvents.EndUpdate()

    gvEvents.BestFitColumns()

    ' The row is found by its key because the ascending sort on location can place it anywhere in
    ' the grid.
    gvEvents.FocusedRowHandle = gvEvents.LocateByValue(eEventColumn.Key.ToString, aoEvent.Key.GetValue, Nothing)

    'Add the new event to the Map
    ZaldaTix.Reports.EditorCharts.DrawEventsChart(moFile, ResultsSwitcher.Chart.Chart)
    If ResultsSwitcher.HasMap Then DrawMap()

    EnableControls()
  End Sub

  Private Sub RemoveEvents()
    'If all events are selected, just clear the collection and GridControl
    If gvEvents.SelectedRowsCount = gvEvents.RowCount Then
      ' When every row is selected, the collection is cleared, one history item is logged, and
      ' LoadEvents rebuilds the table, redrawing only while visible.
      moFile.EventMarkers.Clear()
      moFile.AddHistoryItem("All events removed.")

      LoadEvents()
    Else
      'Process each Event Key and find the event in the EventMarkers property.
      'Remove the old event out of the collection and Table

      Dim loEventKeys As New List(Of String)(gvEvents.SelectedRowsCount)

      'Get keys from Table
      Dim lRowArray() As Integer = gvEvents.GetSelectedRows
      ' All keys are collected before any row is deleted, because deleting a row shifts the
      ' handles of the rows after it; each row is then found again by its key.
      For Each lRow As Integer In lRowArray
        loEventKeys.Add(gvEvents.GetRowCellValue(lRow, "Key"))
      Next

      For Each lsKey As String In loEventKeys
        Dim loEventMarker As LORDATIX.Profiles.EventMarker = Nothing

        ' Keys with no matching marker are skipped, leaving their rows in place.
        If moFile.EventMarkers.TryGetValue(lsKey, loEventMarker) Then
          'Remove the old event out of the File EventMarkers Collection.
          moFile.EventMarkers.Remove(loEventMarker)
          moFile.AddHistoryItem(String.Format("Event '{0}' removed.", loEventMarker.Text.GetValue))

          ' Remove the events from the Grid.
          gvEvents.DeleteRow(gvEvents.LocateByValue("Key", lsKey, Nothing))
        End If
      Next

      ZaldaTix.Reports.EditorCharts.DrawEventsChart(moFile, ResultsSwitcher.Chart.Chart)
      If ResultsSwitcher.HasMap Then DrawMap()
    End If

    EnableControls()
  End Sub

  ''' <summary>
  ''' Removes a single event by key; this is used by the map menu. An unknown key changes nothing
  ''' and skips the redraw.
  ''' </summary>
  Private Sub RemoveEvent(ByVal asKey As String)
    Dim loEventMarker As LORDATIX.Profiles.EventMarker = Nothing

    If moFile.EventMarkers.TryGetValue(asKey, loEventMarker) Then
      'Remove the old event out of the File EventMarkers Collection.
      moFile.EventMarkers.Remove(loEventMarker)
      moFile.AddHistoryItem(String.Format(
                            "Event '{0}' removed.", loEventMarker.Text.GetValue))

      ' Remove the events from the Grid.
      gvEvents.DeleteRow(gvEvents.LocateByValue(eEventColumn.Key.ToString, asKey, Nothing))

      ZaldaTix.Reports.EditorCharts.DrawEventsChart(moFile, ResultsSwitcher.Chart.Chart)
      If ResultsSwitcher.HasMap Then DrawMap()
      EnableControls()
    End If
  End Sub

  ''' <summary>
  ''' Snaps the entered distance to the nearest data point and writes that point's exact value back
  ''' to column 1. For example, typing 1.234 when the nearest point lies at 1.25 sets PointIndex to
  ''' that point and shows 1.25.
  ''' </summary>
  Private Sub SetEventDistance(ByVal aoEvent As LORDATIX.Profiles.EventMarker, ByVal afDistance As Double, ByVal aiGridRow As Integer)
    ' Ready is set True at the end no matter what it was on entry.
    Me.Ready = False 'Prevent loop back from being handled

    Dim lfValue As Double
    If Workspace.Project.UsingMileposts.GetValue Then
      aoEvent.PointIndex.SetValue(moFile.Mileposts.FindNearestIndex(afDistance))
      lfValue = moFile.Mileposts.GetValue(aoEvent.PointIndex.GetValue) 'Reconvert to get the exact same milepost point.
      gvEvents.SetRowCellValue(aiGridRow, gvEvents.Columns(1), lfValue)
    Else
      aoEvent.PointIndex.SetValue(moFile.Distance.FindNearestIndex(afDistance))
      lfValue = moFile.Distance.GetValue(aoEvent.PointIndex.GetValue) 'Reconvert to get the exact same distance point.
      gvEvents.SetRowCellValue(aiGridRow, gvEvents.Columns(1), lfValue)
    End If
    ' Posts the edited row before sorting, so the marker order follows the new location.
    gvEvents.UpdateCurrentRow()

    moFile.EventMarkers.Sort()

    Me.Ready = True 'Allow other updates
  End Sub

#End Region


#Region " Grid Events "

  ''' <summary>
  ''' Handles only user edits made while Ready is True, looking up the marker by the row's key. A
  ''' location edit snaps the distance and updates latitude and longitude from the route; a latitude
  ''' or longitude edit re-derives the distance when the marker has both coordinates. A name edit
  ''' renames the marker. Every branch ends by redrawing the map and chart.
  ''' </summary>
  Private Sub gvEvents_CellValueChanged(ByVal sender As Object, ByVal e As CellValueChangedEventArgs) Handles gvEvents.CellValueChanged
    If Me.Ready Then
      ' Holds the new value as text for the history entry; the latitude, longitude and name
      ' branches overwrite it with the old value.
      Dim lsValue As String = e.Value.ToString
      Dim lsEventKey As String = gvEvents.GetRowCellValue(e.RowHandle, eEventColumn.Key.ToString)
      Dim loEvent As LORDATIX.Profiles.EventMarker = moFile.EventMarkers.Item(lsEventKey)

      If (e.Column.AbsoluteIndex = 1) Then
        'Location
        SetEventDistance(loEvent, CDbl(e.Value), e.RowHandle)
        ' History uses the typed text, not the snapped value SetEventDistance wrote to the grid.
        moFile.AddHistoryItem(loEvent.Text.GetValue & " " & Strings.EventLocation & Strings.HistoryChangedTo & lsValue & " " & Workspace.Project.LocationText)

        'Update the latitude and longitude
        Dim loPoint = moFile.CoordinateOnRoute(loEvent.PointIndex.GetValue)
        ' A zero point means the route has no coordinate at that index, so the existing latitude
        ' and longitude are kept.
        If loPoint.IsNotZero Then
          loEvent.Latitude.SetValue(loPoint.Y)
          loEvent.Longitude.SetValue(loPoint.X)

          ' Ready is set False around these writes so they do not run the latitude and longitude
          ' branches, which would derive the distance again from the coordinates just set.
          ' SetEventDistance posted the row, so the sort may have moved it: its handle is found
          ' again by its key.
          Me.Ready = False
          Dim lhRow As Integer = gvEvents.LocateByValue(eEventColumn.Key.ToString, loEvent.Key.GetValue, Nothing)
          gvEvents.SetRowCellValue(lhRow, gvEvents.Columns(2), loEvent.Latitude.GetValue)
          gvEvents.SetRowCellValue(lhRow, gvEvents.Columns(3), loEvent.Longitude.GetValue)
          Me.Ready = True
        End If

      ElseIf (e.Column.AbsoluteIndex = 4) Then
        'Event Name
        lsValue = loEvent.Text.GetValue
        ' The old name was saved first so the history entry records both the old and the new name.
        loEvent.Text.SetValue(e.Value)
        moFile.AddHistoryItem(lsValue & " " & Strings.EventName & Strings.HistoryChangedTo & CType(e.Value, String))
      ElseIf (e.Column.AbsoluteIndex = 2) Then
        'Latitude
        lsValue = loEvent.Latitude.ToString
        ' The latitude is stored before HasCoordinates is checked, so entering the second
        ' coordinate is what triggers the distance recalculation.
        loEvent.Latitude.SetValue(CType(e.Value, Double))
        moFile.AddHistoryItem(loEvent.Text.GetValue & " " & Strings.EventLatitude & Strings.HistoryChangedTo & CType(e.Value, String))

        If loEvent.HasCoordinates Then
          Dim lfDistance = moFile.DistanceOnRoute(loEvent.Latitude.GetValue, loEvent.Longitude.GetValue)
          SetEventDistance(loEvent, lfDistance, e.RowHandle)
          moFile.AddHistoryItem(loEvent.Text.GetValue & " " & Strings.EventLocation & Strings.HistoryChangedTo & Reports.Utils.GetLocationValue(moFile, loEvent.PointIndex.GetValue) & " " & Workspace.Project.LocationText)
        End If
      ElseIf (e.Column.AbsoluteIndex = 3) Then
        'Longitude
        lsValue = loEvent.Longitude.ToString
        loEvent.Longitude.SetValue(CType(e.Value, Double))
        moFile.AddHistoryItem(loEvent.Text.GetValue & " " & Strings.EventLongitude & Strings.HistoryChangedTo & CType(e.Value, String))

        If loEvent.HasCoordinates Then
          Dim lfDistance = moFile.DistanceOnRoute(loEvent.Latitude.GetValue, loEvent.Longitude.GetValue)
          SetEventDistance(loEvent, lfDistance, e.RowHandle)
          moFile.AddHistoryItem(loEvent.Text.GetValue & " " & Strings.EventLocation & Strings.HistoryChangedTo & Reports.Utils.GetLocationValue(moFile, loEvent.PointIndex.GetValue) & " " & Workspace.Project.LocationText)
        End If
      End If

      If ResultsSwitcher.HasMap Then DrawMap()
      ZaldaTix.Reports.EditorCharts.DrawEventsChart(moFile, ResultsSwitcher.Chart.Chart)

    End If
  End Sub

  Private Sub mnuGridCopyWithoutHeaders_Click(ByVal sender As Object, ByVal e As EventArgs)
    ' Nothing is copied when the WPF host is unavailable; the argument selects whether headers are
    ' included.
    If Wpf.WpfHost.IsAvailable Then _eventsVM.CopyEventsToClipboardCommand.Execute(False)
  End Sub

  Private Sub mnuGridCopyWithHeaders_Click(ByVal sender As Object, ByVal e As EventArgs)
    If Wpf.WpfHost.IsAvailable Then _eventsVM.CopyEventsToClipboardCommand.Execute(True)
  End Sub

  ''' <summary>
  ''' Acts only with exactly one selected row and a map, centring on that row's coordinates at the
  ''' editor's stored zoom level.
  ''' </summary>
  Private Sub mnuGridZoomToEvent_Click(sender As Object, e As EventArgs)
    If gvEvents.SelectedRowsCount = 1 AndAlso ResultsSwitcher.HasMap Then
      Dim lhIndex As Integer = gvEvents.GetSelectedRows()(0)
      Dim lfLatitude As Double = gvEvents.GetRowCellValue(lhIndex, eEventColumn.Latitude.ToString)
      Dim lfLongitude As Double = gvEvents.GetRowCellValue(lhIndex, eEventColumn.Longitude.ToString)

      Me.ResultsSwitcher.Map.SetView(moEditor.MapZoomLevel.GetValue, lfLatitude, lfLongitude)
    End If
  End Sub

  Private Sub PasteEvents_Click(ByVal sender As Object, ByVal e As EventArgs)
    ' The paste command runs only with the WPF host, but the grid is rebuilt from moFile every
    ' time, so it shows whatever markers the file holds.
    If Wpf.WpfHost.IsAvailable Then _eventsVM.PasteEventsFromClipboardCommand.Execute(Nothing)
    LoadEvents()
  End Sub

  ''' <summary>
  ''' Only the sort arrow is removed from the header drawing; LoadEvents still sorts column 1
  ''' ascending.
  ''' </summary>
  Private Sub gvEvents_CustomDrawColumnHeader(ByVal sender As Object, ByVal e As ColumnHeaderCustomDrawEventArgs) _
                                              Handles gvEvents.CustomDrawColumnHeader
    'Turn OFF sorting for our events grid. This removes the little sorting arrow.
    Dim loElementInfo As DevExpress.Utils.Drawing.DrawElementInfo = Nothing
    For Each loElement As DevExpress.Utils.Drawing.DrawElementInfo In DirectCast(e.Info, DevExpress.Utils.Drawing.HeaderObjectInfoArgs).InnerElements
      If (TypeOf (loElement.ElementInfo) Is DevExpress.Utils.Drawing.SortedShapeObjectInfoArgs) Then
        loElementInfo = loElement
        Exit For
      End If
    Next
    If (loElementInfo IsNot Nothing) Then
      DirectCast(e.Info, DevExpress.Utils.Drawing.HeaderObjectInfoArgs).InnerElements.Remove(loElementInfo)
      ' Bounds are recalculated after the arrow is removed so the header lays out without that
      ' space.
      e.Painter.CalcObjectBounds(e.Info)
    End If
  End Sub

  ''' <summary>
  ''' Focus changes caused by the code's own grid writes while Ready is False are ignored.
  ''' </summary>
  Private Sub gvEvents_FocusedRowChanged(ByVal sender As Object, ByVal e As FocusedRowChangedEventArgs) Handles gvEvents.FocusedRowChanged
    If Me.Ready = True Then
      EnableControls()
    End If
  End Sub

  ''' <summary>
  ''' Remove is enabled only when the menu is opened on a row, and Show on map only with a single
  ''' selection. The grid's own menu is replaced by mnuGrid, shown at the click point converted to
  ''' screen coordinates.
  ''' </summary>
  Private Sub gvEvents_PopupMenuShowing(ByVal sender As Object, ByVal e As PopupMenuShowingEventArgs) Handles gvEvents.PopupMenuShowing
    If e.MenuType = GridMenuType.Row Then
      mnuGridRemoveEvent.Enabled = True
    Else
      mnuGridRemoveEvent.Enabled = False
    End If

    mnuGridZoomToEvent.Enabled = (gvEvents.SelectedRowsCount = 1)

    mnuGrid.Show(grdEvents.PointToScreen(e.Point))
  End Sub

#End Region

#Region "Context Menu Events"

  ''' <summary>
  ''' Works like AddEvent_Click, but the marker takes the right-clicked coordinates. Its point index
  ''' is set from the nearest distance only when the file has a route.
  ''' </summary>
  Private Sub mnuMapAddEvent_Click(ByVal sender As Object, ByVal e As EventArgs)
    Dim lsEvent As String
    Using loDlg As New InputDialog
      lsEvent = loDlg.InputBox(Me.ParentForm, Strings.NewEvent, Strings.ZaldaTix, "").Trim
    End Using

    If (lsEvent.Length > 0) Then
      Me.Ready = False

      'Want this one Lat/Long (XY based).
      Dim loEventMarker As New LORDATIX.Profiles.EventMarker
      loEventMarker.Latitude.SetValue(moMouseGeoCoordinates.Y)
      loEventMarker.Longitude.SetValue(moMouseGeoCoordinates.X)
      loEventMarker.Text.SetValue(lsEvent)
      loEventMarker.Type.SetValue(LORDATIX.Profiles.eEventType.Generic)

      'Set the Distance. -- Nearest point or first point if the XY was filtered out during import
      If moFile.HasRoute Then
        ' The distance along the route from the clicked coordinates is snapped to the nearest
        ' distance point index.
        Dim lfDistanceAlongRoute = moFile.DistanceOnRoute(loEventMarker.Latitude.GetValue, loEventMarker.Longitude.GetValue)
        loEventMarker.PointIndex.SetValue(moFile.Distance.FindNearestIndex(lfDistanceAlongRoute))
      End If
      moFile.EventMarkers.Add(loEventMarker)

      AddEvent(loEventMarker)

      Me.Ready = True
    End If
  End Sub

  ''' <summary>
  ''' The key was stored in the item's Tag by Map_ContextMenuRequest.
  ''' </summary>
  Private Sub mnuMapRemoveEvent_Click(ByVal sender As Object, ByVal e As EventArgs)
    RemoveEvent(CStr(mnuMapRemoveEvent.Tag))
  End Sub

  Private Sub Map_ContextMenuRequest(ByVal afLongitude As Double,
                                     ByVal afLatitude As Double,
                                     ByVal asKey As String)

    ' The coordinates are kept for Add. An empty key means the click missed every event, and
    ' Remove is disabled. A non-empty key is stored in the Remove item's Tag for
    ' mnuMapRemoveEvent_Click.
    moMouseGeoCoordinates = New LORDATIX.PointD(afLongitude, afLatitude)
    If (asKey Is Nothing OrElse asKey.Length = 0) Then
      mnuMapRemoveEvent.Enabled = False
    Else
      mnuMapRemoveEvent.Enabled = True
      mnuMapRemoveEvent.Tag = asKey
    End If

    ' The grid Paste item's enabled state is refreshed from whether the clipboard holds text, each
    ' time the map menu opens.
    mnuGridPaste.Enabled = Clipboard.ContainsText

    ' MousePosition is already in screen coordinates, so no conversion is needed.
    mnuMap.Show(MousePosition)
  End Sub

  ''' <summary>
  ''' KML and KMZ export differ only in the container; both call WriteKML with the project and the
  ''' output stream.
  ''' </summary>
  Private Sub Map_ExportToKML(ByVal asFile As String)
    ZaldaTix.Reports.KML.ToKML(Workspace.Project, asFile, AddressOf WriteKML)
  End Sub

  Private Sub Map_ExportToKMZ(ByVal asFile As String)
    ZaldaTix.Reports.KML.ToKMZ(Workspace.Project, asFile, AddressOf WriteKML)
  End Sub

  ''' <summary>
  ''' Shared, so it reads the file through the project's editor key rather than moFile. It writes a
  ''' named Document with two styles, then one Folder holding the file's start and stop markers,
  ''' route and events.
  ''' </summary>
  Private Shared Sub WriteKML(ByVal aoProject As Project, ByVal aoStream As Stream)
    Dim loFile As LORDATIX.Profiles.DataFile = aoProject.Files.Item(aoProject.Editor.FileKey.GetValue)

    Using loWriter As XmlWriter = ZaldaTix.Reports.KML.CreateXmlWriter(aoStream)
      loWriter.WriteStartElement("Document")
      loWriter.WriteElementString("name", aoProject.Title & " - " & Strings.Editor & " - " & Strings.Events)
      loWriter.WriteElementString("open", "1")
      ZaldaTix.Reports.KML.WriteStyle(loWriter, "route", System.Drawing.Color.Gainsboro, 6)
      ZaldaTix.Reports.KML.WriteStyle(loWriter, "TotalSection", Workspace.Options.CurrentChartTemplate.BackgroundColor, 6)

      ' The folder is written closed ("0") while the document opens expanded ("1").
      loWriter.WriteStartElement("Folder")
      loWriter.WriteElementString("name", loFile.Name)
      loWriter.WriteElementString("open", "0")
      ZaldaTix.Reports.KML.WriteFileStartStop(loWriter, loFile)
      ZaldaTix.Reports.KML.WriteRoute(loWriter, loFile)
      ZaldaTix.Reports.KML.WriteEvents(loWriter, loFile)
      loWriter.WriteEndElement()

      ' Only Document and Folder are opened here; this last call closes an outer element that must
      ' already be open on the writer CreateXmlWriter returns.
      loWriter.WriteEndElement()
      loWriter.WriteEndElement()
    End Using
  End Sub

#End Region


End Class
