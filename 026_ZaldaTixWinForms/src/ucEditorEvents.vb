' Edits the event markers of the file the project's editor points at, through a grid bound to a
' DataTable and a shared results switcher whose chart and map show the same events. Grid cell
' edits and the add and remove items on the grid and map popups change the file's EventMarkers
' collection, then save the file through the project, and then the grid row, events chart and map
' are updated. The _FormLoaded flag gates the handlers: UpdateData and CellValueChanged return at
' once while it is False, and code that writes grid cells itself turns it off so those writes do
' not run the edit logic again. Initialize attaches the popup menus to the ribbon's bar manager.
' Show attaches the chart and map handlers and Hide detaches them, so each Show is meant to be
' paired with a Hide.
Imports LORDATIX
Imports LORDATIX.Profiles
Imports LORDATIX.Profiles.Extensions
Imports LORDATIX.Profiles.Export
Imports LORDATIX.ValueTypeExtensions
Imports DevExpress.Data
Imports DevExpress.XtraGrid.Views.Base
Imports DevExpress.XtraGrid.Views.Grid
Imports DevExpress.XtraGrid.Columns
Imports DevExpress.XtraEditors
Imports DevExpress.XtraEditors.Controls
Imports DevExpress.XtraEditors.Mask
Imports DevExpress.Utils
Imports DevExpress.Utils.Drawing
Imports DevExpress.Utils.Menu
Imports DevExpress.XtraTreeList
Imports DevExpress.XtraTreeList.Nodes
Imports DevExpress.XtraBars
Imports DevExpress.XtraBars.Ribbon
Imports ZaldaTix.Common

Namespace ZaldaTix.WinForms
''' <summary>
''' Content control driven by its host: Initialize once with the ribbon, UpdateData to load the
''' editor's file, then Show and Hide to switch it in and out.
''' </summary>
Friend NotInheritable Class ucEditorEvents
    Inherits IContentControl


    ''' <summary>
    ''' File being edited; Nothing when the editor has no file key. Most handlers use it without a
    ''' null check.
    ''' </summary>
    Private _File As LORDATIX.Profiles.File
    Private _Editor As ZaldaTix.Common.Editor
    ''' <summary>
    ''' Rebuilt by every UpdateData that finds a file, bound to grdEvents, and disposed by
    ''' ClearData.
    ''' </summary>
    Private _EventsTable As DataTable
    ''' <summary>
    ''' The last map point that was right-clicked; it is used by mnuMapAddEvent.
    ''' </summary>
    Private _Coordinates As LORDATIX.PointD
    ''' <summary>
    ''' Declared WithEvents so FileNameRequested is handled here; it is assigned through
    ''' ResultsSwitcher and used by Show and DrawMap without a null check, so it must be set first.
    ''' </summary>
    Private WithEvents moResultsSwitcher As ucResultsSwitcher
    ''' <summary>
    ''' The popup menus and their items are created here but only get a bar manager and their items
    ''' in Initialize.
    ''' </summary>
    Private mpopupChart As New DevExpress.XtraBars.PopupMenu()
    Private WithEvents mnuChartAddEvent As New BarButtonItem()
    Private WithEvents mnuChartRemoveEvent As New BarButtonItem()
    Private mpopupMap As New DevExpress.XtraBars.PopupMenu()
    Private WithEvents mnuMapAddEvent As New BarButtonItem()
    Private WithEvents mnuMapRemoveEvent As New BarButtonItem()
    ''' <summary>
    ''' The grid add and remove items are also linked into the ribbon's Events group, so their
    ''' Enabled and Visibility settings show in both places.
    ''' </summary>
    Private mpopupGrid As New DevExpress.XtraBars.PopupMenu()
    Private WithEvents mnuGridAddEvent As New BarButtonItem()
    Private WithEvents mnuGridRemoveEvent As New BarButtonItem()
    Private WithEvents mnuGridToClipboard As New BarButtonItem()
    Private WithEvents mnuGridToClipboardNoHeaders As New BarButtonItem()

    Public Sub New()
        Me.InitializeComponent()
    End Sub

    Friend Property ResultsSwitcher As ucResultsSwitcher
        Get
            Return Me.moResultsSwitcher
        End Get
        Set(ByVal value As ucResultsSwitcher)
            Me.moResultsSwitcher = value
        End Set
    End Property

#Region "Events"

    ''' <summary>
    ''' Supplies the name through the ByRef argument in the form "Title: Editor: Events", the same
    ''' text WriteKML uses for the KML document name.
    ''' </summary>
    Private Sub moResultsSwitcher_FileNameRequested(ByRef pFileName As String) Handles moResultsSwitcher.FileNameRequested
        pFileName = ZaldaTix.Common.Application.Project.Title + ": " + My.Resources.Strings.Editor + ": " + My.Resources.Strings.Events
    End Sub

    ''' <summary>
    ''' The event key is read from the item's Tag, as the map remove item does.
    ''' </summary>
    Private Sub mnuChartRemoveEvent_ItemClick(ByVal sender As Object, ByVal e As DevExpress.XtraBars.ItemClickEventArgs) Handles mnuChartRemoveEvent.ItemClick
        Me.RemoveEvent(CStr(CType(Me.mnuChartRemoveEvent, BarItem).Tag))
    End Sub

    ''' <summary>
    ''' Used when the chart is printed: profiles are drawn first and the events chart second, on the
    ''' chart being printed.
    ''' </summary>
    Private Sub Chart_DrawChartForPrinting(ByVal chart As LORDATIX.UI.Win.ChartEx)
        ZaldaTix.Win.EditorCharts.DrawProfilesChart(Me._File, chart, True)
        ZaldaTix.Win.EditorCharts.DrawEventsChart(Me._File, chart)
    End Sub

    Private Sub mnuGridAddEvent_ItemClick(ByVal sender As Object, ByVal e As DevExpress.XtraBars.ItemClickEventArgs) Handles mnuGridAddEvent.ItemClick

        Utils.AddTrace(Me.Name, My.Resources.Strings.User + ": " + My.Resources.Strings.AddEvent)
        ' InputBox returns an empty string on Cancel, so Cancel and an empty name both add
        ' nothing.
        Dim l_strNewName As String = InputBox(My.Resources.Strings.NewEvent, String.Empty, String.Empty)
        If l_strNewName.Length > 0 Then
            ' Unlike the map item, no coordinates or point index are set here; the marker keeps
            ' the values Add gives it.
            Dim l_objEventMarker As EventMarker = Me._File.EventMarkers.Add(0, l_strNewName, eEventType.Generic)
            Me.AddEvent(l_objEventMarker)
        End If
    End Sub

    Private Sub mnuGridRemoveEvent_ItemClick(ByVal sender As Object, ByVal e As DevExpress.XtraBars.ItemClickEventArgs) Handles mnuGridRemoveEvent.ItemClick

        Utils.AddTrace(Me.Name, My.Resources.Strings.User + ": " + My.Resources.Strings.RemoveEvent)
        ' Convert.ToString turns a missing cell value into an empty string, which is then passed
        ' to RemoveEvent as the key.
        Dim l_strKey As String = Convert.ToString(Me.gvEvents.GetFocusedRowCellValue(Common.TableColumns.eEventColumn.Key.ToString))
        Me.RemoveEvent(l_strKey)
    End Sub

    ''' <summary>
    ''' True copies the column headers together with the selected rows; the item below passes False
    ''' to copy the rows only.
    ''' </summary>
    Private Sub mnuGridToClipboard_ItemClick(ByVal sender As Object, ByVal e As DevExpress.XtraBars.ItemClickEventArgs) Handles mnuGridToClipboard.ItemClick
        Me.grdEvents.CopyToClipboard(True)
    End Sub

    Private Sub mnuGridToClipboardNoHeaders_ItemClick(ByVal sender As Object, ByVal e As DevExpress.XtraBars.ItemClickEventArgs) Handles mnuGridToClipboardNoHeaders.ItemClick
        Me.grdEvents.CopyToClipboard(False)
    End Sub

    ''' <summary>
    ''' Dispatches on the column's absolute index: 1 is the location, 2 latitude, 3 longitude and 4
    ''' the name; column 0 is the hidden key. These positions depend on the column order
    ''' CreateEventsTable produces.
    ''' </summary>
    Private Sub gvEvents_CellValueChanged(ByVal sender As Object, ByVal e As CellValueChangedEventArgs) Handles gvEvents.CellValueChanged
        If Me._FormLoaded = False Then
            Return
        End If

        Dim strValue As String = e.Value.ToString
        Dim strOldValue As String

        Utils.AddTrace(Me.Name, Me.grdEvents.Name + " " + My.Resources.Strings.TraceCellChanged + ": " + e.Column.Name, strValue)

        ' The hidden key column links the grid row to its EventMarker in the file.
        Dim strEventKey As String = Convert.ToString(Me.gvEvents.GetRowCellValue(e.RowHandle, Common.TableColumns.eEventColumn.Key.ToString))
        Dim l_objEvent As EventMarker = Me._File.EventMarkers(strEventKey)

        'Distance
        If e.Column.AbsoluteIndex = 1 Then
            ' The typed location is snapped to a data point by SetEventDistance, which writes the
            ' snapped value back into column 1.
            Me.SetEventDistance(l_objEvent, CDbl(e.Value), e.RowHandle)

            'Active Project Check
            '-----------------------------------------------
            Me._File.AddHistoryItem(My.Resources.Strings.EventLocation + ": " + l_objEvent.Text.GetValue + My.Resources.Strings.HistoryChangedTo + strValue + " : " + ZaldaTix.Common.Application.Project.LocationText)
            '-----------------------------------------------

            Dim l_fltActualLocation As System.Windows.Point = Me._File.CoordinateOnRoute(l_objEvent.PointIndex.GetValue)
            ' Coordinates are only replaced when the route gives a non-zero point for the event's
            ' new point index.
            If l_fltActualLocation.IsNotZero() Then

                l_objEvent.Latitude.SetValue(CSng(l_fltActualLocation.Y))
                l_objEvent.Longitude.SetValue(CSng(l_fltActualLocation.X))

                ' With the flag off, writing columns 2 and 3 does not run the latitude and
                ' longitude branches, which would compute the distance again from the new
                ' coordinates.
                Me._FormLoaded = False
                ' Latitude comes from the point's Y and longitude from its X.
                Me.gvEvents.SetRowCellValue(e.RowHandle, Me.gvEvents.Columns(2), l_objEvent.Latitude.GetValue)
                Me.gvEvents.SetRowCellValue(e.RowHandle, Me.gvEvents.Columns(3), l_objEvent.Longitude.GetValue)
                Me._FormLoaded = True
            End If

            'Name
        ElseIf e.Column.AbsoluteIndex = 4 Then
            ' The old name is read before SetValue so the history entry can show both the old and
            ' the new name.
            strOldValue = l_objEvent.Text.GetValue
            l_objEvent.Text.SetValue(CStr(e.Value))

            'Active Project Check
            '-----------------------------------------------
            Me._File.AddHistoryItem(My.Resources.Strings.EventName + ": " + strOldValue + My.Resources.Strings.HistoryChangedTo + CStr(e.Value))
            '------------------------------------------------

            'Latitude
        ElseIf e.Column.AbsoluteIndex = 2 Then
            strOldValue = l_objEvent.Latitude.ToString

            ' The distance is only recomputed once HasCoordinates is True, so entering the first
            ' of the two coordinates only stores it.
            l_objEvent.Latitude.SetValue(CSng(e.Value))

            'Active Project Check
            '-----------------------------------------------
            Me._File.AddHistoryItem(My.Resources.Strings.EventLatitude + ": " + l_objEvent.Text.GetValue + My.Resources.Strings.HistoryChangedTo + CStr(e.Value))
            '------------------------------------------------

            If l_objEvent.HasCoordinates Then
                Dim l_sngDistance As Single = Me._File.DistanceOnRoute(l_objEvent.Latitude.GetValue, l_objEvent.Longitude.GetValue)
                ' The history entry below reads column 1 back after this call, so it records the
                ' snapped location and not the raw route distance.
                Me.SetEventDistance(l_objEvent, l_sngDistance, e.RowHandle)

                'Active Project Check
                '-----------------------------------------------
                Me._File.AddHistoryItem(My.Resources.Strings.EventLocation + ": " + l_objEvent.Text.GetValue + My.Resources.Strings.HistoryChangedTo + Convert.ToString(Me.gvEvents.GetRowCellValue(e.RowHandle, Me.gvEvents.Columns(1))) + " : " + ZaldaTix.Common.Application.Project.LocationText)
                '------------------------------------------------
            End If

            'Longitude
        ElseIf e.Column.AbsoluteIndex = 3 Then
            strOldValue = l_objEvent.Longitude.ToString

            l_objEvent.Longitude.SetValue(CSng(e.Value))

            'Active Project Check
            '-----------------------------------------------
            Me._File.AddHistoryItem(My.Resources.Strings.EventLongitude + ": " + l_objEvent.Text.GetValue + My.Resources.Strings.HistoryChangedTo + CStr(e.Value))
            '------------------------------------------------

            If l_objEvent.HasCoordinates Then
                Dim l_sngDistance As Single = Me._File.DistanceOnRoute(l_objEvent.Latitude.GetValue, l_objEvent.Longitude.GetValue)
                Me.SetEventDistance(l_objEvent, l_sngDistance, e.RowHandle)

                'Active Project Check
                '-----------------------------------------------
                Me._File.AddHistoryItem(My.Resources.Strings.EventLocation + ": " + l_objEvent.Text.GetValue + My.Resources.Strings.HistoryChangedTo + Convert.ToString(Me.gvEvents.GetRowCellValue(e.RowHandle, Me.gvEvents.Columns(1))) + " : " + ZaldaTix.Common.Application.Project.LocationText)
                '------------------------------------------------
            End If
        End If

        ' Runs after every branch, including edits to columns that no branch handles: the map and
        ' events chart are redrawn and the file is saved.
        Me.DrawMap()
        ZaldaTix.Win.EditorCharts.DrawEventsChart(Me._File, Me.ResultsSwitcher.Chart.ChartControl)
        ZaldaTix.Common.Application.Project.SaveUpdatedFile(Me._File)
    End Sub

    ''' <summary>
    ''' Strips the sort glyph from each header and recalculates its bounds so the caption uses the
    ''' freed space. Column 1 still sorts ascending but shows no arrow. e.Handled is not set, so the
    ''' default painting continues with the changed info.
    ''' </summary>
    Private Sub gvEvents_CustomDrawColumnHeader(ByVal sender As Object, ByVal e As DevExpress.XtraGrid.Views.Grid.ColumnHeaderCustomDrawEventArgs) Handles gvEvents.CustomDrawColumnHeader

        Dim l_objInfo As HeaderObjectInfoArgs = CType(e.Info, HeaderObjectInfoArgs)

        ' get a sort shape object 
        Dim l_objSortedElement As DrawElementInfo = Nothing

        ' Only the first sort shape element found is removed (Exit For).
        For Each element As DrawElementInfo In l_objInfo.InnerElements
            If TypeOf element.ElementInfo Is SortedShapeObjectInfoArgs Then
                l_objSortedElement = element
                Exit For
            End If
        Next element

        If Not l_objSortedElement Is Nothing Then
            l_objInfo.InnerElements.Remove(l_objSortedElement)
            e.Painter.CalcObjectBounds(e.Info)
        End If
    End Sub

    ''' <summary>
    ''' During loading, when the flag is False, the remove item's state is left for Show or
    ''' UpdateData to set.
    ''' </summary>
    Private Sub gvEvents_FocusedRowChanged(ByVal sender As System.Object, ByVal e As DevExpress.XtraGrid.Views.Base.FocusedRowChangedEventArgs) Handles gvEvents.FocusedRowChanged
        If Me._FormLoaded Then
            Me.EnableControls()
        End If
    End Sub

    ''' <summary>
    ''' Remove is enabled only for a right-click on a data row. e.Point is converted from grid
    ''' coordinates to screen coordinates before the popup is shown.
    ''' </summary>
    Private Sub gvEvents_PopupMenuShowing(ByVal sender As Object, ByVal e As DevExpress.XtraGrid.Views.Grid.PopupMenuShowingEventArgs) Handles gvEvents.PopupMenuShowing
        If e.MenuType = GridMenuType.Row Then
            Me.mnuGridRemoveEvent.Enabled = True
        Else
            Me.mnuGridRemoveEvent.Enabled = False
        End If
        Me.mpopupGrid.ShowPopup(Me.grdEvents.PointToScreen(e.Point))
    End Sub

    ''' <summary>
    ''' Builds the marker at the map point stored by the last Map_ContextMenuRequest. The flag stays
    ''' off until the row is added and focused, so grid events raised in between are ignored.
    ''' </summary>
    Private Sub mnuMapAddEvent_ItemClick(ByVal sender As Object, ByVal e As DevExpress.XtraBars.ItemClickEventArgs) Handles mnuMapAddEvent.ItemClick

        Utils.AddTrace(Me.Name, My.Resources.Strings.User + ": " + My.Resources.Strings.AddEvent)
        Dim l_strNewName As String = InputBox(My.Resources.Strings.NewEvent, String.Empty, String.Empty)
        If l_strNewName.Length > 0 Then
            Me._FormLoaded = False

            Dim l_objEvent As EventMarker = Me._File.EventMarkers.Add(0, l_strNewName, eEventType.Generic)

            ' The stored X is the longitude and Y the latitude, matching the order in which
            ' Map_ContextMenuRequest builds the point.
            l_objEvent.Longitude.SetValue(CSng(Me._Coordinates.X))
            l_objEvent.Latitude.SetValue(CSng(Me._Coordinates.Y))

            ' Without a route the point index keeps the value given by Add.
            If Me._File.HasRoute Then
                Dim l_sngDistance As Single = Me._File.DistanceOnRoute(l_objEvent.Latitude.GetValue, l_objEvent.Longitude.GetValue)
                ' DistanceOnRoute is measured from the first distance sample, where the route
                ' starts. For example, a first sample of 100 and 25 along the route give the index
                ' nearest 125.
                l_objEvent.PointIndex.SetValue(Me._File.Distance.FindNearestIndex(l_sngDistance))
            End If
            Me.AddEvent(l_objEvent)

            Me._FormLoaded = True
        End If
    End Sub

    Private Sub mnuMapRemoveEvent_ItemClick(ByVal sender As Object, ByVal e As DevExpress.XtraBars.ItemClickEventArgs) Handles mnuMapRemoveEvent.ItemClick

        ' The key comes from the Tag set when the map popup was requested over an event.
        Me.RemoveEvent(CStr(CType(Me.mnuMapRemoveEvent, BarItem).Tag))
    End Sub

    ''' <summary>
    ''' Raised by the map on a right-click with the geographic position and the key of any event
    ''' under the pointer.
    ''' </summary>
    Private Sub Map_ContextMenuRequest(ByVal pLongitude As Double, ByVal pLatitude As Double, ByVal pEventKey As String)
        System.Diagnostics.Trace.WriteLine(My.Resources.Strings.TraceMapContextMenuRequested)
        ' The coordinates are kept for the add item. An empty key means empty map space was
        ' clicked, and the remove item is disabled.
        Me._Coordinates = New LORDATIX.PointD(pLongitude, pLatitude)
        If String.IsNullOrEmpty(pEventKey) Then
            Me.mnuMapRemoveEvent.Enabled = False
        Else
            Me.mnuMapRemoveEvent.Enabled = True
            Me.mnuMapRemoveEvent.Tag = pEventKey
        End If
        ' The popup opens at the screen mouse position, because the arguments are geographic
        ' coordinates and not pixels.
        mpopupMap.ShowPopup(System.Windows.Forms.Control.MousePosition)
    End Sub

    ''' <summary>
    ''' Both exports hand WriteKML to the report code as the callback that writes the document body
    ''' for the project.
    ''' </summary>
    Private Sub Map_ExportToKML(ByVal pKMLPath As String)
        ZaldaTix.Reports.KML.ToKML(ZaldaTix.Common.Application.Project, pKMLPath, AddressOf WriteKML)
    End Sub

    Private Sub Map_ExportToKMZ(ByVal pKMZPath As String)
        ZaldaTix.Reports.KML.ToKMZ(ZaldaTix.Common.Application.Project, pKMZPath, AddressOf WriteKML)
    End Sub

    ''' <summary>
    ''' Writes the events KML for the project's editor file, which is the file UpdateData last
    ''' loaded into _File. The output is a Document element with a name, two line styles and one
    ''' Folder that holds the start and stop, the route and the events.
    ''' </summary>
    Private Shared Sub WriteKML(ByVal pProject As Common.Project, ByVal pStream As IO.Stream)

        Dim l_objFile As File = pProject.Files.Item(pProject.Editor.FileKey.GetValue)

        Using writer As Xml.XmlWriter = Reports.KML.CreateXmlWriter(pStream)

            writer.WriteStartElement("Document")
            writer.WriteElementString("name", pProject.Title + ": " + My.Resources.Strings.Editor + ": " + My.Resources.Strings.Events)
            ' In KML, open set to 1 shows the document expanded, while the folder below uses 0 and
            ' starts collapsed.
            writer.WriteElementString("open", "1")

            Reports.KML.WriteStyle(writer, "Route", Color.Gainsboro, 6)
            Reports.KML.WriteStyle(writer, "ChartBackground", ZaldaTix.Common.Application.Options.CurrentChartTemplate.BackgroundColor, 6)

            writer.WriteStartElement("Folder")
            writer.WriteElementString("name", l_objFile.Name)
            writer.WriteElementString("open", "0")

            Reports.KML.WriteFileStartStop(writer, l_objFile)
            Reports.KML.WriteRoute(writer, l_objFile)

            Reports.KML.WriteEvents(writer, l_objFile)

            ' End Folder 
            writer.WriteEndElement()

            ' End KML document 
            writer.WriteEndElement()

            ' There are three end calls against two starts here, so this last one closes an
            ' element that was already open on the writer this method received.
            writer.WriteEndElement()

        End Using
    End Sub

#End Region

#Region "Subroutines"

    ''' <summary>
    ''' Add needs a loaded file. Remove also needs a focused row; Integer.MinValue is the grid's
    ''' invalid row handle, meaning no row has focus.
    ''' </summary>
    Private Sub EnableControls()
        Me.mnuGridAddEvent.Enabled = (Me._File IsNot Nothing)
        If Me.gvEvents.FocusedRowHandle = Integer.MinValue OrElse Me._EventsTable.Rows.Count = 0 Then
            Me.mnuGridRemoveEvent.Enabled = False
        Else
            Me.mnuGridRemoveEvent.Enabled = True
        End If
    End Sub

    ''' <summary>
    ''' Handlers are only removed while the control is visible, which matches when Show added them,
    ''' so calling Hide twice does nothing more. The ribbon items are hidden on every call, but the
    ''' Events group itself stays visible.
    ''' </summary>
    Friend Overrides Sub Hide()

        If Me.Visible Then
            RemoveHandler Me.ResultsSwitcher.Chart.DrawChartForPrinting, AddressOf Chart_DrawChartForPrinting
            RemoveHandler Me.ResultsSwitcher.Map.ContextMenuRequest, AddressOf Map_ContextMenuRequest
            RemoveHandler Me.ResultsSwitcher.Map.ExportToKML, AddressOf Map_ExportToKML
            RemoveHandler Me.ResultsSwitcher.Map.ExportToKMZ, AddressOf Map_ExportToKMZ

            Me.Visible = False
        End If

        Me.mnuGridAddEvent.Visibility = BarItemVisibility.Never
        Me.mnuGridRemoveEvent.Visibility = BarItemVisibility.Never
    End Sub

    ''' <summary>
    ''' Only a call made while the control is hidden does the setup; every call ends with
    ''' EnableControls.
    ''' </summary>
    Friend Overrides Sub Show(ByVal p_frmRibbon As RibbonControl)

        If Me.Visible = False Then
            'show map
            Me.DrawMap()


            ' The map handlers are only attached when a map is available, while the chart printing
            ' handler is always attached.
            If Me.ResultsSwitcher.MapAvailable Then
                AddHandler Me.ResultsSwitcher.Map.ContextMenuRequest, AddressOf Map_ContextMenuRequest
                AddHandler Me.ResultsSwitcher.Map.ExportToKML, AddressOf Map_ExportToKML
                AddHandler Me.ResultsSwitcher.Map.ExportToKMZ, AddressOf Map_ExportToKMZ
            End If


            AddHandler Me.ResultsSwitcher.Chart.DrawChartForPrinting, AddressOf Chart_DrawChartForPrinting

            'Draw the chart
            ZaldaTix.Win.EditorCharts.DrawEventsChart(Me._File, Me.ResultsSwitcher.Chart.ChartControl)

            ' The shared switcher is moved into this control, 2 pixels below the grid and filling
            ' the rest of the height. For example, a grid at top 0 with height 200 in a 500-pixel
            ' control puts the switcher at y 202 with height 298.
            Me.Controls.Add(Me.ResultsSwitcher)
            Me.ResultsSwitcher.SetBounds(Me.grdEvents.Left, Me.grdEvents.Top + Me.grdEvents.Height + 2, Me.grdEvents.Width, Me.Height - Me.grdEvents.Top - Me.grdEvents.Height - 2)
            Me.ResultsSwitcher.Anchor = AnchorStyles.Top Or AnchorStyles.Bottom Or AnchorStyles.Left Or AnchorStyles.Right
            ' Makes the ribbon's Events group visible, the same group Initialize links the grid
            ' add and remove items into.
            p_frmRibbon.Pages.Item(0).Groups.Item(My.Resources.Strings.Events).Visible = True
            Me.mnuGridAddEvent.Visibility = BarItemVisibility.Always
            Me.mnuGridRemoveEvent.Visibility = BarItemVisibility.Always

            Me.Visible = True
        End If

        Me.EnableControls()
    End Sub

    ''' <summary>
    ''' Attaches all three popup menus to the ribbon's bar manager and fills them. This must run
    ''' before any popup is shown or any ribbon group is used.
    ''' </summary>
    Friend Overrides Sub Initialize(ByVal p_frmRibbon As RibbonControl)
        mpopupMap.Manager = p_frmRibbon.Manager
        Me.mnuMapAddEvent.Glyph = My.Resources.AddEvent_16
        Me.mnuMapAddEvent.RibbonStyle = RibbonItemStyles.SmallWithText
        Me.mnuMapRemoveEvent.Glyph = My.Resources.RemoveEvent_16
        Me.mnuMapRemoveEvent.RibbonStyle = RibbonItemStyles.SmallWithText
        mpopupMap.AddItem(Me.mnuMapAddEvent)
        mpopupMap.AddItem(Me.mnuMapRemoveEvent)

        Me.mnuGridAddEvent.Glyph = My.Resources.AddEvent_16
        Me.mnuGridAddEvent.RibbonStyle = RibbonItemStyles.SmallWithText
        Me.mnuGridRemoveEvent.Glyph = My.Resources.RemoveEvent_16
        Me.mnuGridRemoveEvent.RibbonStyle = RibbonItemStyles.SmallWithText
        p_frmRibbon.Pages.Item(0).Groups.Item(My.Resources.Strings.Events).ItemLinks.Add(Me.mnuGridAddEvent)
        p_frmRibbon.Pages.Item(0).Groups.Item(My.Resources.Strings.Events).ItemLinks.Add(Me.mnuGridRemoveEvent)

        mpopupGrid.Manager = p_frmRibbon.Manager
        mpopupGrid.AddItem(Me.mnuGridAddEvent)
        mpopupGrid.AddItem(Me.mnuGridRemoveEvent)
        mpopupGrid.AddItem(Me.mnuGridToClipboard)
        mpopupGrid.AddItem(Me.mnuGridToClipboardNoHeaders)
        ' Links(0) is the link AddItem just created in the grid popup, so the clipboard items
        ' begin a new group under a separator.
        Me.mnuGridToClipboard.Links(0).BeginGroup = True

        mpopupChart.Manager = p_frmRibbon.Manager
        Me.mnuChartAddEvent.Glyph = My.Resources.AddEvent_16
        Me.mnuChartAddEvent.RibbonStyle = RibbonItemStyles.SmallWithText
        Me.mnuChartRemoveEvent.Glyph = My.Resources.RemoveEvent_16
        Me.mnuChartRemoveEvent.RibbonStyle = RibbonItemStyles.SmallWithText
        mpopupChart.AddItem(Me.mnuChartAddEvent)
        mpopupChart.AddItem(Me.mnuChartRemoveEvent)
    End Sub

    ''' <summary>
    ''' Clears the switcher, unbinds the grid and disposes the events table. UpdateData is the only
    ''' place that rebuilds these.
    ''' </summary>
    Friend Overrides Sub ClearData()
        If Me.ResultsSwitcher IsNot Nothing Then Me.ResultsSwitcher.Clear()
        Me.grdEvents.DataSource = Nothing
        Me._Editor = Nothing
        Me._File = Nothing
        If Me._EventsTable IsNot Nothing Then
            Me._EventsTable.Clear()
            Me._EventsTable.Dispose()
            Me._EventsTable = Nothing
        End If
    End Sub

    ''' <summary>
    ''' Returns at once while the flag is False. Otherwise it resolves the file from the editor's
    ''' key, picks the edit masks, rebuilds and binds the events table and sets up the columns by
    ''' position.
    ''' </summary>
    Friend Overrides Sub UpdateData()
        If Me._FormLoaded = False Then
            Return
        End If

        Me._Editor = ZaldaTix.Common.Application.Project.Editor
        ' An empty file key means no file is selected, and the grid and chart are cleared.
        If Me._Editor.FileKey.Length = 0 Then
            Me._File = Nothing
        Else
            Me._File = ZaldaTix.Common.Application.Project.Files(Me._Editor.FileKey.GetValue)
        End If

        If Me._File Is Nothing Then
            '------------------------------------------------------
            '   Clear the Chart
            '------------------------------------------------------
            If Me.ResultsSwitcher IsNot Nothing Then Me.ResultsSwitcher.Clear()
            '------------------------------------------------------
            Me.grdEvents.DataSource = Nothing
            If Me._EventsTable IsNot Nothing Then Me._EventsTable.Clear()
        Else
            Dim l_strPositionColumnFormat As String
            ' With mileposts the location mask does not depend on the file's unit. Without them,
            ' feet and meters each get their own mask, while miles and kilometers share the
            ' milepost mask.
            If ZaldaTix.Common.Application.Project.UsingMileposts.GetValue Then
                l_strPositionColumnFormat = TableColumns.MILEPOST_EDIT_MASK
            Else
                ' For a unit other than these four, no mask string is assigned.
                Select Case Me._File.Distance.Unit.ID
                    Case LORDATIX.eUnit.Feet
                        l_strPositionColumnFormat = TableColumns.FEET_EDIT_MASK
                    Case LORDATIX.eUnit.Meters
                        l_strPositionColumnFormat = TableColumns.METERS_EDIT_MASK
                    Case LORDATIX.eUnit.Miles
                        l_strPositionColumnFormat = TableColumns.MILEPOST_EDIT_MASK
                    Case LORDATIX.eUnit.Kilometers
                        l_strPositionColumnFormat = TableColumns.MILEPOST_EDIT_MASK
                End Select
            End If
            Me.txtEventLocation.Mask.EditMask = l_strPositionColumnFormat

            ' Latitude and longitude use the same coordinate mask.
            l_strPositionColumnFormat = TableColumns.CORDINATE_EDIT_MASK
            Me.txtLatitude.Mask.EditMask = l_strPositionColumnFormat

            l_strPositionColumnFormat = TableColumns.CORDINATE_EDIT_MASK
            Me.txtLongitude.Mask.EditMask = l_strPositionColumnFormat

            Me._EventsTable = Reports.Events.CreateEventsTable(Me._File)

            Me.grdEvents.DataSource = Me._EventsTable

            ' Column 0 holds the key and is hidden; the cell change handler finds rows through it.
            Me.gvEvents.Columns(0).Visible = False

            Me.gvEvents.Columns(1).BestFit()
            Me.gvEvents.Columns(1).ColumnEdit = Me.txtEventLocation
            ' Sorting on the location keeps the rows in route order, so a row can move after its
            ' location is edited.
            Me.gvEvents.Columns(1).SortOrder = ColumnSortOrder.Ascending

            Me.gvEvents.Columns(2).BestFit()
            Me.gvEvents.Columns(2).ColumnEdit = Me.txtLatitude

            Me.gvEvents.Columns(3).BestFit()
            Me.gvEvents.Columns(3).ColumnEdit = Me.txtLongitude

            ' -------- Updates the DXNumericTextBox as necessary
            Me.grdEvents.UpdateColumnFormats()

            Me.gvEvents.BestFitColumns()
            ' The map is only drawn when visible; Show draws it when the control becomes visible.
            If Me.Visible Then
                Me.DrawMap()
            End If
        End If

        If Me.Visible Then
            Me.EnableControls()
        End If

    End Sub

    ''' <summary>
    ''' Sets the captions of all popup and ribbon items from the current resource strings, then
    ''' refreshes the switcher's own strings.
    ''' </summary>
    Friend Overrides Sub UpdateLanguage()
        Me.mnuGridAddEvent.Caption = My.Resources.Strings.AddEvent
        Me.mnuGridRemoveEvent.Caption = My.Resources.Strings.RemoveEvent

        Me.mnuGridToClipboard.Caption = My.Resources.Strings.GridCopyToClipboard
        Me.mnuGridToClipboardNoHeaders.Caption = My.Resources.Strings.GridCopyToClipboardNoHeaders

        Me.mnuChartAddEvent.Caption = My.Resources.Strings.AddEvent
        Me.mnuChartRemoveEvent.Caption = My.Resources.Strings.RemoveEvent

        Me.mnuMapAddEvent.Caption = My.Resources.Strings.AddEvent
        Me.mnuMapRemoveEvent.Caption = My.Resources.Strings.RemoveEvent

        If Me.ResultsSwitcher IsNot Nothing Then
            Me.ResultsSwitcher.UpdateStrings()
        End If

        'Update the column widths (re-size) in case language has changed.
        Me.gvEvents.BestFitColumns()
    End Sub

    ''' <summary>
    ''' Clears the overlays before any checks, so with no file or nothing to map the map ends up
    ''' empty. Otherwise it draws the start and stop, the route if there is one, and then the
    ''' events.
    ''' </summary>
    Private Sub DrawMap()

        Me.ResultsSwitcher.Map.ClearOverlays()

        ' ------------- Draws the Map - if necessary
        If Me._File Is Nothing OrElse Me._File.HasMappableData = False Then
            Return
        End If

        ' ------------- Maps Start/Stop
        MapUtils.DrawStartStop(Me.ResultsSwitcher.Map, Me._File, False)

        ' ------------- Draws Route
        If Me._File.HasRoute Then
            MapUtils.DrawFileRoute(Me._File.RouteCoordinateX.GetValues(), Me._File.RouteCoordinateY.GetValues())
        End If

        ' ------------- Maps Events
        MapUtils.DrawEvents(Me.ResultsSwitcher.Map, Me._File, True)
    End Sub

    ''' <summary>
    ''' Removes the marker from the file and saves the file before deleting the grid row found by
    ''' key, then redraws the chart and map and updates the button states.
    ''' </summary>
    Private Sub RemoveEvent(ByVal p_strKey As String)
        Utils.AddDebugTrace(Me.Name, My.Resources.Strings.RemoveEvent.ToLower)

        Me._File.EventMarkers.Remove(p_strKey)

        ZaldaTix.Common.Application.Project.SaveUpdatedFile(Me._File)

        Me.gvEvents.DeleteRow(Me.gvEvents.LocateByValue(Common.TableColumns.eEventColumn.Key.ToString, p_strKey))

        'Draw Events
        ZaldaTix.Win.EditorCharts.DrawEventsChart(Me._File, Me.ResultsSwitcher.Chart.ChartControl)

        'Draw Map
        Me.DrawMap()

        EnableControls()
    End Sub

    ''' <summary>
    ''' Snaps a location to the nearest index of the milepost or distance series, depending on the
    ''' project setting. It stores that index on the event, writes the series value back into column
    ''' 1 and re-sorts the markers. The flag is off during the cell write so CellValueChanged
    ''' ignores it, and it is left True when the method ends.
    ''' </summary>
    Private Sub SetEventDistance(ByVal p_objEvent As EventMarker, ByVal p_sngDistance As Double, ByVal p_intRowHandle As Integer)

        Me._FormLoaded = False

        Dim l_dblItemMarker As Double

        If ZaldaTix.Common.Application.Project.UsingMileposts.GetValue Then
            p_objEvent.PointIndex.SetValue(Me._File.Mileposts.FindNearestIndex(p_sngDistance))
            l_dblItemMarker = Me._File.Mileposts.GetValue(p_objEvent.PointIndex.GetValue)
            Me.gvEvents.SetRowCellValue(p_intRowHandle, Me.gvEvents.Columns(1), l_dblItemMarker)

        Else
            p_objEvent.PointIndex.SetValue(Me._File.Distance.FindNearestIndex(p_sngDistance))
            l_dblItemMarker = Me._File.Distance.GetValue(p_objEvent.PointIndex.GetValue)
            Me.gvEvents.SetRowCellValue(p_intRowHandle, Me.gvEvents.Columns(1), l_dblItemMarker)
        End If

        ' Posts the written value to the bound row, so the grid's ascending sort on column 1 can
        ' move the row.
        Me.gvEvents.UpdateCurrentRow()

        ' Keeps the collection in location order after the point index changes.
        Me._File.EventMarkers.Sort()

        ' -------- Reset our skip flags
        Me._FormLoaded = True
    End Sub

    ''' <summary>
    ''' Sorts and saves the file, appends the table row and then focuses the new row by key so it is
    ''' selected even after the grid's sort.
    ''' </summary>
    Private Sub AddEvent(ByVal p_objEventMarker As EventMarker)
        Utils.AddDebugTrace(Me.Name, My.Resources.Strings.AddEvent.ToLower)

        Me._File.EventMarkers.Sort()

        ZaldaTix.Common.Application.Project.SaveUpdatedFile(Me._File)

        ' BeginUpdate and EndUpdate batch the new row so the grid repaints once.
        Me.gvEvents.BeginUpdate()

        Reports.Events.AddEventToTable(Me._EventsTable, Me._File, p_objEventMarker)
        Me.gvEvents.EndUpdate()

        Me.gvEvents.BestFitColumns()

        ' Setting the focus raises FocusedRowChanged, which only updates the buttons when the flag
        ' is True; the map add path has it False at this point.
        Me.gvEvents.FocusedRowHandle = Me.gvEvents.LocateByValue(Common.TableColumns.eEventColumn.Key.ToString, p_objEventMarker.Key.GetValue)

        'Draw Events
        ZaldaTix.Win.EditorCharts.DrawEventsChart(Me._File, Me.ResultsSwitcher.Chart.ChartControl)

        'Draw Map
        Me.DrawMap()
    End Sub

#End Region
End Class
End Namespace
