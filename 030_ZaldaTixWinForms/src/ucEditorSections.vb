' Edits the sections of the data file selected in the project's editor, through a grid bound to a
' DataTable, a default-section dropdown, ribbon and context menus, and a shared results switcher
' that shows a map and a chart. Edits made in the grid or from the map menu go through
' SetStartDistance or SetStopDistance. These snap a location to the nearest sample index, record
' history, write the snapped values back into the grid and rebuild the section path, and
' SectionChanged then redraws the map and chart. The Ready flag stops event handlers from reacting
' while this code is itself changing the grid or the dropdown. Initialize has to run before
' UpdateData and Show, because it creates the ribbon items, the menus, the editor masks and the
' template collection. Show attaches the map and chart handlers, and Hide detaches them.
Imports System.ComponentModel
Imports System.IO
Imports DevExpress.Data
Imports DevExpress.Utils.Drawing
Imports DevExpress.XtraBars
Imports DevExpress.XtraEditors
Imports DevExpress.XtraEditors.Controls
Imports DevExpress.XtraEditors.Mask
Imports DevExpress.XtraEditors.Repository
Imports DevExpress.XtraGrid
Imports DevExpress.XtraGrid.Columns
Imports DevExpress.XtraGrid.Views.Base
Imports DevExpress.XtraGrid.Views.Grid
Imports ZaldaTix.Common
Imports ZaldaTix.Common.TableColumns
Imports ZaldaTix.Reports
Imports ZaldaTix.Languages
Imports ZaldaTix.Wpf
Imports LORDATIX
Imports LORDATIX.Profiles
Imports LORDATIX.Profiles.IO
Imports LORDATIX.UI.Win
Imports Telerik.Windows.Controls.Map
Imports System.Windows
Imports System.Windows.Media

Partial Friend NotInheritable Class ucEditorSections
    Inherits IContentControl

    ''' <summary>
    ''' Unit used for every Length value in the grid. UpdateData sets it to meters when the project
    ''' uses metric and to feet otherwise.
    ''' </summary>
    Private miLengthUnit As Units.eUnit
    ''' <summary>
    ''' File whose sections are edited, or Nothing when the editor has no file key. EnableControls,
    ''' InitDefaultSection and DrawMap check it for Nothing. The edit and menu handlers use it
    ''' directly, so they rely on UpdateData having loaded a file first.
    ''' </summary>
    Private moFile As DataFile
    Private moEditor As Editor
    ''' <summary>
    ''' Grid data source, rebuilt by LoadSections. Its columns are addressed by eSectionsColumn
    ''' values, both by index and by name. AddSectionNew and the map's add item append rows to it
    ''' directly instead of rebuilding it.
    ''' </summary>
    Private moSectionsTable As DataTable
    ''' <summary>
    ''' Injected writer that ExportSelectionsToPPF uses to write one section per file.
    ''' </summary>
    Private ReadOnly _ppfWriterHelper As WriterHelpers
    ''' <summary>
    ''' Injected exporter that ExportSelectionsToProject uses to write the selected sections into a
    ''' new project file.
    ''' </summary>
    Private ReadOnly _projectExporter As ProjectExporter
    ''' <summary>
    ''' Sections saved by Copy to Template and replayed by Add from Template. UpdateData does not
    ''' touch it, so it survives switching files. ClearData empties it.
    ''' </summary>
    Private Property SectionsTemplate As SectionCollection
    ''' <summary>
    ''' Map position captured when the map context menu opens, with X holding the longitude and Y
    ''' the latitude. The map's add, set start and set stop items read it.
    ''' </summary>
    Private Property MouseGeoCoordinates As System.Windows.Point
    Private _ResultsSwitcher As ucResultsSwitcher

    ''' <summary>
    ''' Shared control that hosts the map and chart. Show moves it into this control and reads its
    ''' Map and Chart.
    ''' </summary>
    Friend Property ResultsSwitcher As ucResultsSwitcher
        Get
            Return _ResultsSwitcher
        End Get
        Set(ByVal value As ucResultsSwitcher)
            ' Detaches from the previous switcher before attaching to the new one, so that a
            ' switcher that has been replaced no longer calls back into this control.
            If _ResultsSwitcher IsNot Nothing Then
                RemoveHandler _ResultsSwitcher.FileNameRequested, AddressOf ResultsSwitcher_FileNameRequested
            End If
            _ResultsSwitcher = value
            If _ResultsSwitcher IsNot Nothing Then
                AddHandler _ResultsSwitcher.FileNameRequested, AddressOf ResultsSwitcher_FileNameRequested
            End If
        End Set
    End Property

    ''' <summary>
    ''' Supplies a default file name through the ByRef argument, made of the project title followed
    ''' by the localized Editor and Sections words and joined with " - ".
    ''' </summary>
    Private Sub ResultsSwitcher_FileNameRequested(ByRef asPath As String)
        asPath = Workspace.Project.Title & " - " & Strings.Editor & " - " & Strings.Sections
    End Sub

    ''' <summary>
    ''' Posts the combo value as soon as it changes, so that CellValueChanged runs when the user
    ''' picks a type rather than only when the cell loses focus.
    ''' </summary>
    Private Sub cboSectionType_EditValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cboSectionType.EditValueChanged
        If Ready = True Then
            gvSections.PostEditor()
        End If
    End Sub

    'sets the default section
    Private Sub ddDefaultSection_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles ddDefaultSection.SelectedIndexChanged
        ' Guarded by Ready because InitDefaultSection clears and refills this dropdown. Without
        ' the guard, refilling would write a key back into the file.
        If Ready = True Then
            moFile.DefaultSectionKey.SetValue(ddDefaultSection.SelectedStringItem.Value)
        End If
    End Sub

    ''' <summary>
    ''' Marking the spin as handled stops the up/down keys and the mouse wheel from changing a
    ''' distance value.
    ''' </summary>
    Private Sub txtDistance_Spin(ByVal sender As Object, ByVal e As DevExpress.XtraEditors.Controls.SpinEventArgs)
        e.Handled = True
    End Sub

    ''' <summary>
    ''' Same suppression of spinning for the latitude and longitude editors.
    ''' </summary>
    Private Sub txtPosition_Spin(ByVal sender As Object, ByVal e As DevExpress.XtraEditors.Controls.SpinEventArgs)
        e.Handled = True
    End Sub

    Private Sub mnuGridAddSection_ItemClick(ByVal sender As Object, ByVal e As DevExpress.XtraBars.ItemClickEventArgs) Handles mnuGridAddSection.ItemClick
        AddSectionNew()
    End Sub

    ''' <summary>
    ''' The single and plural export items run the same code. PopupMenuShowing decides which of the
    ''' two is visible.
    ''' </summary>
    Private Sub mnuGridExportSection_ItemClick(ByVal sender As Object, ByVal e As DevExpress.XtraBars.ItemClickEventArgs) Handles mnuGridExportSection.ItemClick
        ExportSelectionsToPPF(SelectedRowKeys)
    End Sub

    Private Sub mnuGridExportSections_ItemClick(ByVal sender As Object, ByVal e As DevExpress.XtraBars.ItemClickEventArgs) Handles mnuGridExportSections.ItemClick
        ExportSelectionsToPPF(SelectedRowKeys)
    End Sub

    ''' <summary>
    ''' Like the export items, both remove items pass the keys of every selected row.
    ''' </summary>
    Private Sub mnuGridRemoveSection_ItemClick(ByVal sender As Object, ByVal e As DevExpress.XtraBars.ItemClickEventArgs) Handles mnuGridRemoveSection.ItemClick
        RemoveSelections(SelectedRowKeys)
    End Sub

    Private Sub mnuGridRemoveSections_ItemClick(ByVal sender As Object, ByVal e As DevExpress.XtraBars.ItemClickEventArgs) Handles mnuGridRemoveSections.ItemClick
        RemoveSelections(SelectedRowKeys)
    End Sub

    ''' <summary>
    ''' The Boolean argument is the only difference from the handler below.
    ''' </summary>
    Private Sub mnuGridToClipboard_ItemClick(ByVal sender As Object, ByVal e As DevExpress.XtraBars.ItemClickEventArgs) Handles mnuGridToClipboard.ItemClick
        grdSections.CopyToClipboard(True)
    End Sub

    Private Sub mnuGridToClipboardNoHeaders_ItemClick(ByVal sender As Object, ByVal e As DevExpress.XtraBars.ItemClickEventArgs) Handles mnuGridToClipboardNoHeaders.ItemClick
        grdSections.CopyToClipboard(False)
    End Sub

    'handles when cell values are changing
    Private Sub gvSections_CellValueChanged(ByVal sender As Object, ByVal e As DevExpress.XtraGrid.Views.Base.CellValueChangedEventArgs) Handles gvSections.CellValueChanged
        Dim loSection As Section
        Dim msOldName As String

        ' Ready is cleared so that the grid cell writes made by the helpers below do not re-enter
        ' this handler. SetStartDistance and SetStopDistance set Ready back to True themselves
        ' when they finish.
        If Ready = True Then
            Ready = False
            ' The hidden Key column links the grid row to its Section in the file.
            Dim sectionkey = CStr(gvSections.GetRowCellValue(e.RowHandle, eSectionsColumn.Key.ToString))
            loSection = moFile.Sections(sectionkey)

            ' Columns are matched by AbsoluteIndex against eSectionsColumn, so the
            ' column order produced by CreateSectionsTable must match that enum.
            If e.Column.AbsoluteIndex = eSectionsColumn.Type Then

                ' The Type cell holds the ListItem chosen from cboSectionType. The history item
                ' records the section's current type text and the newly chosen text.
                Dim typeObject = DirectCast(e.Value, ListItem(Of eSectionType))
                moFile.AddHistoryItem("Type for section '" & loSection.Name & "'",
                                    loSection.Type.ToString(),
                                    typeObject.Text)

                loSection.Type.SetValue(typeObject.Value)
                ' Only Generic sections appear in the default-section dropdown, so changing a
                ' section's type can add or remove its entry there.
                InitDefaultSection()
            ElseIf e.Column.AbsoluteIndex = eSectionsColumn.SectionName Then

                ' The edited value is passed to AddHistoryItem together with the section's current
                ' name, before that name is overwritten below.
                msOldName = CType(e.Value, String)
                moFile.AddHistoryItem("Section name", loSection.Name, msOldName)

                loSection.Name = CType(e.Value, String)
                ' The dropdown shows section names, so a rename has to repopulate it.
                InitDefaultSection()

            ElseIf e.Column.AbsoluteIndex = eSectionsColumn.StartLocation Then
                ' The typed location is snapped to the nearest sample. SetStartDistance then
                ' writes the snapped value, the new length and the on-route coordinates back into
                ' this row.
                SetStartDistance(loSection, CDbl(e.Value), e.RowHandle)

            ElseIf e.Column.AbsoluteIndex = eSectionsColumn.StopLocation Then
                SetStopDistance(loSection, CDbl(e.Value), e.RowHandle)

            ElseIf e.Column.AbsoluteIndex = eSectionsColumn.StartLatitude Then

                ' A coordinate edit moves the start location only when both start coordinates are
                ' valid. In that case the point is projected onto the route, and SetStartDistance
                ' replaces the typed coordinates with the route's coordinates at the snapped
                ' index.
                moFile.AddHistoryItem("Start latitude for " & loSection.Name & Strings.HistoryChangedTo & [e].Value.ToString())
                loSection.StartLatitude = CType(e.Value, Double)
                If loSection.HasValidStartCoordinates Then
                    Dim lfDistance As Double = moFile.distanceOnRoute(loSection.StartLatitude, loSection.StartLongitude)
                    SetStartDistance(loSection, lfDistance, e.RowHandle)
                End If

                ' The path is rebuilt even when the coordinates are not yet valid, so the map
                ' always reflects the section's current state.
                loSection.CreatePath(moFile)

            ElseIf e.Column.AbsoluteIndex = eSectionsColumn.StartLongitude Then

                ' Same flow as the latitude branch: record history, store the value, and move the
                ' start location only once the start pair is valid.
                moFile.AddHistoryItem("Start longitude for " & loSection.Name & Strings.HistoryChangedTo & [e].Value.ToString())
                loSection.StartLongitude = CType(e.Value, Double)
                If loSection.HasValidStartCoordinates Then
                    Dim lfDistance As Double = moFile.distanceOnRoute(loSection.StartLatitude, loSection.StartLongitude)
                    SetStartDistance(loSection, lfDistance, e.RowHandle)
                End If

                loSection.CreatePath(moFile)

            ElseIf e.Column.AbsoluteIndex = eSectionsColumn.StopLatitude Then

                ' Stop coordinates follow the same pattern and call SetStopDistance, which leaves
                ' the start location unchanged.
                moFile.AddHistoryItem("Stop latitude for " & loSection.Name & Strings.HistoryChangedTo & [e].Value.ToString())
                loSection.StopLatitude = CType(e.Value, Double)
                If loSection.HasValidStopCoordinates Then
                    Dim lfDistance As Double = moFile.distanceOnRoute(loSection.StopLatitude, loSection.StopLongitude)
                    SetStopDistance(loSection, lfDistance, e.RowHandle)
                End If

                loSection.CreatePath(moFile)

            ElseIf e.Column.AbsoluteIndex = eSectionsColumn.StopLongitude Then

                moFile.AddHistoryItem("Stop longitude for " & loSection.Name & Strings.HistoryChangedTo & [e].Value.ToString())
                loSection.StopLongitude = CType(e.Value, Double)
                If loSection.HasValidStopCoordinates Then
                    Dim lfDistance As Double = moFile.distanceOnRoute(loSection.StopLatitude, loSection.StopLongitude)
                    SetStopDistance(loSection, lfDistance, e.RowHandle)
                End If

                loSection.CreatePath(moFile)

            End If

            ' Column widths are refitted because snapped values and recomputed lengths can change
            ' the cell text.
            gvSections.BestFitColumns()
            ' Every branch ends with the map and chart being redrawn, because any of these edits
            ' can move a section's path.
            SectionChanged()

            Ready = True
        End If
    End Sub

    ''' <summary>
    ''' Removes the sort glyph from each header before it is painted, so the ascending sort that
    ''' LoadSections applies on Start Location is not shown. CalcObjectBounds recomputes the header
    ''' layout once the element is gone.
    ''' </summary>
    Private Sub gvSections_CustomDrawColumnHeader(ByVal sender As Object, ByVal e As DevExpress.XtraGrid.Views.Grid.ColumnHeaderCustomDrawEventArgs) Handles gvSections.CustomDrawColumnHeader
        Dim drawElementHandle As DrawElementInfo = Nothing
        For Each loElement As DrawElementInfo In CType(e.Info, HeaderObjectInfoArgs).InnerElements
            If TypeOf loElement.ElementInfo Is SortedShapeObjectInfoArgs Then
                drawElementHandle = loElement
                Exit For
            End If
        Next loElement
        If Not (drawElementHandle Is Nothing) Then
            CType(e.Info, HeaderObjectInfoArgs).InnerElements.Remove(drawElementHandle)
            e.Painter.CalcObjectBounds(e.Info)
        End If
    End Sub

    Private Sub gvSections_FocusedRowChanged(ByVal sender As Object, ByVal e As DevExpress.XtraGrid.Views.Base.FocusedRowChangedEventArgs) Handles gvSections.FocusedRowChanged
        If Ready = True Then
            EnableControls()
        End If
    End Sub

    Private Sub gvSections_HiddenEditor(ByVal sender As Object, ByVal e As EventArgs) Handles gvSections.HiddenEditor
        ' Commits pending edits to the DataTable as soon as the in-place editor closes, instead of
        ' waiting for the focus to leave the row.
        If gvSections.FocusedRowModified = True Then
            gvSections.UpdateCurrentRow()
        End If
    End Sub

    ''' <summary>
    ''' Shows the singular export and remove items for exactly one selected row and the plural items
    ''' for two or more. With no selection, or outside a row, all four are hidden. The menu is then
    ''' shown by hand at the click point, which is converted from grid coordinates to screen
    ''' coordinates.
    ''' </summary>
    Private Sub gvSections_PopupMenuShowing(ByVal sender As Object, ByVal e As DevExpress.XtraGrid.Views.Grid.PopupMenuShowingEventArgs) Handles gvSections.PopupMenuShowing
        If e.MenuType = GridMenuType.Row Then
            If gvSections.SelectedRowsCount = 1 Then
                mnuGridExportSection.Visibility = BarItemVisibility.Always
                mnuGridExportSections.Visibility = BarItemVisibility.Never
                mnuGridRemoveSection.Visibility = BarItemVisibility.Always
                mnuGridRemoveSections.Visibility = BarItemVisibility.Never
            ElseIf gvSections.SelectedRowsCount > 1 Then
                mnuGridExportSection.Visibility = BarItemVisibility.Never
                mnuGridExportSections.Visibility = BarItemVisibility.Always
                mnuGridRemoveSection.Visibility = BarItemVisibility.Never
                mnuGridRemoveSections.Visibility = BarItemVisibility.Always
            Else
                mnuGridExportSection.Visibility = BarItemVisibility.Never
                mnuGridExportSections.Visibility = BarItemVisibility.Never
                mnuGridRemoveSection.Visibility = BarItemVisibility.Never
                mnuGridRemoveSections.Visibility = BarItemVisibility.Never
            End If
        Else
            mnuGridExportSection.Visibility = BarItemVisibility.Never
            mnuGridExportSections.Visibility = BarItemVisibility.Never
            mnuGridRemoveSection.Visibility = BarItemVisibility.Never
            mnuGridRemoveSections.Visibility = BarItemVisibility.Never
        End If

        mnuGrid.ShowPopup(grdSections.PointToScreen(e.Point))
    End Sub

    ''' <summary>
    ''' Cancels an edit that would reverse a section or put a coordinate out of range. Any
    ''' conversion failure, such as an empty or non-numeric value, falls into the Catch and marks
    ''' the value invalid with the grid's default error text.
    ''' </summary>
    Private Sub gvSections_ValidatingEditor(ByVal sender As Object, ByVal e As DevExpress.XtraEditors.Controls.BaseContainerValidateEditorEventArgs) Handles gvSections.ValidatingEditor
        Dim lfValue As Double
        Dim leProfilerDirection As eDirectionOfTravel
        Dim lbUsingMileposts As Boolean

        leProfilerDirection = moFile.ProfilerDirection
        ' Mileposts can run in either direction, so their order is checked against the profiler
        ' direction. Plain distances always increase.
        lbUsingMileposts = Workspace.Project.UsingMileposts.GetValue

        Try
            Select Case gvSections.FocusedColumn.AbsoluteIndex
                ' The edited value is the start, and the stop comes from the row. Example with
                ' mileposts and the Reverse direction: a start of 12.5 against a stop of 10.0 is
                ' valid, while a start of 9.0 is rejected.
                Case eSectionsColumn.StartLocation
                    Dim startMileMarker As Double = CType(e.Value, Double)
                    Dim stopMileMarker As Double = CType(gvSections.GetRowCellValue(gvSections.FocusedRowHandle, gvSections.Columns(eSectionsColumn.StopLocation)), Double)

                    If lbUsingMileposts = False Then
                        e.Valid = startMileMarker < stopMileMarker
                        If e.Valid = False Then
                            e.ErrorText = "Start distance must be less than Stop distance."
                        End If
                    Else
                        ' When the direction is neither Forward nor Reverse, e.Valid keeps the
                        ' value it arrived with.
                        If leProfilerDirection = eDirectionOfTravel.Forward Then
                            e.Valid = startMileMarker < stopMileMarker
                        ElseIf leProfilerDirection = eDirectionOfTravel.Reverse Then
                            e.Valid = startMileMarker > stopMileMarker
                        End If
                        If e.Valid = False Then
                            e.ErrorText = "Start milepost must be before the stop milepost, in the direction of travel."
                        End If
                    End If


                ' Mirrors the start check: the edited value is the stop, and the start comes from
                ' the row.
                Case eSectionsColumn.StopLocation
                    Dim startMileMarker As Double = CType(gvSections.GetRowCellValue(gvSections.FocusedRowHandle, gvSections.Columns(eSectionsColumn.StartLocation)), Double)
                    Dim stopMileMarker As Double = CType(e.Value, Double)

                    If leProfilerDirection = eDirectionOfTravel.Forward Then
                        e.Valid = startMileMarker < stopMileMarker
                    ElseIf leProfilerDirection = eDirectionOfTravel.Reverse Then
                        e.Valid = startMileMarker > stopMileMarker
                    End If

                    If lbUsingMileposts = False Then
                        e.Valid = startMileMarker < stopMileMarker
                        If e.Valid = False Then
                            e.ErrorText = "Start distance must be less than Stop distance."
                        End If
                    Else
                        If leProfilerDirection = eDirectionOfTravel.Forward Then
                            e.Valid = startMileMarker < stopMileMarker
                        ElseIf leProfilerDirection = eDirectionOfTravel.Reverse Then
                            e.Valid = startMileMarker > stopMileMarker
                        End If
                        If e.Valid = False Then
                            e.ErrorText = "Start milepost must be before the stop milepost, in the direction of travel."
                        End If
                    End If

                ' The bounds are inclusive, so exactly -180 and 180 are accepted.
                Case eSectionsColumn.StartLongitude, eSectionsColumn.StopLongitude
                    lfValue = CType(e.Value, Double)
                    If lfValue < -180 OrElse lfValue > 180 Then
                        e.Valid = False
                    End If
                    If e.Valid = False Then
                        e.ErrorText = "Longitudes cannot be less than -180 or greater than 180."
                    End If

                ' Latitudes are likewise accepted from -90 to 90 inclusive.
                Case eSectionsColumn.StartLatitude, eSectionsColumn.StopLatitude
                    lfValue = CType(e.Value, Double)
                    If lfValue < -90 OrElse lfValue > 90 Then
                        e.Valid = False
                    End If
                    If e.Valid = False Then
                        e.ErrorText = "Latitudes cannot be less than -90 or greater than 90."
                    End If

            End Select
        Catch
            e.Valid = False
        End Try
    End Sub

    Private Sub tbbSectionsAdd_ItemClick(ByVal sender As Object, ByVal e As DevExpress.XtraBars.ItemClickEventArgs) Handles tbbSectionsAdd.ItemClick
        AddSectionNew()
    End Sub

    ''' <summary>
    ''' Add from Template is available only after Copy to Template has put at least one section into
    ''' SectionsTemplate.
    ''' </summary>
    Private Sub mnuSectionsAdd_BeforePopup(ByVal sender As Object, ByVal e As CancelEventArgs) Handles mnuSectionsAdd.BeforePopup
        mnuSectionsAddFromTemplate.Enabled = (SectionsTemplate.Count <> 0)
    End Sub

    Private Sub mnuSectionsAddNew_ItemClick(ByVal sender As Object, ByVal e As DevExpress.XtraBars.ItemClickEventArgs) Handles mnuSectionsAddNew.ItemClick
        AddSectionNew()
    End Sub

    ''' <summary>
    ''' Adds a new Section built from each template entry to the file. The template stays filled, so
    ''' it can be applied again. The whole grid is rebuilt by LoadSections instead of appending rows
    ''' one at a time.
    ''' </summary>
    Private Sub mnuSectionsAddFromTemplate_ItemClick(ByVal sender As Object, ByVal e As DevExpress.XtraBars.ItemClickEventArgs) Handles mnuSectionsAddFromTemplate.ItemClick
        Dim loSectionNew As Section

        For Each loSectionTemplate As Section In SectionsTemplate
            loSectionNew = New Section(loSectionTemplate)
            moFile.AddSection(loSectionNew)
        Next

        SectionChanged()
        LoadSections()
    End Sub

    ''' <summary>
    ''' Replaces the template rather than adding to it. Every section except the Full one is added
    ''' as a new Section built from the file's section.
    ''' </summary>
    Private Sub mnuSectionsCopyToTemplate_ItemClick(ByVal sender As Object, ByVal e As DevExpress.XtraBars.ItemClickEventArgs) Handles mnuSectionsCopyToTemplate.ItemClick
        SectionsTemplate.Clear()

        For Each loSection As Section In moFile.Sections.Where(Function(aoItem) aoItem.Type.GetValue <> eSectionType.Full)
            SectionsTemplate.Add(New Section(loSection))
        Next

    End Sub

    Private Sub mnuSectionsCopyToPPF_ItemClick(ByVal sender As Object, ByVal e As DevExpress.XtraBars.ItemClickEventArgs) Handles mnuSectionsCopyToPPF.ItemClick
        ExportSelectionsToPPF(SelectedRowKeys)
    End Sub

    Private Sub mnuSectionsCopyToProject_ItemClick(ByVal sender As Object, ByVal e As DevExpress.XtraBars.ItemClickEventArgs) Handles mnuSectionsCopyToProject.ItemClick
        ExportSelectionsToProject(SelectedRowKeys)
    End Sub

    ''' <summary>
    ''' Used when the chart is printed: the editor profile is drawn first and the sections are drawn
    ''' over it on the same chart.
    ''' </summary>
    Private Sub Chart_DrawChartForPrinting(ByVal aoChart As ChartEx)
        Dim loChartProfile As New EditorProfileChart

        loChartProfile.Draw(moFile, aoChart, True)
        EditorCharts.DrawSectionsChart(moFile, aoChart)
    End Sub

    '' handle context menu request from map
    Private Sub Map_ContextMenuRequest(ByVal afLongitude As Double, ByVal afLatitude As Double, ByVal asKey As String)
        ' Section-specific items are enabled only when the key names a section of the current
        ' file. Each item keeps the key in its Tag for its click handler. The click position is
        ' stored either way, so Add Section works on empty map space as well.
        If String.IsNullOrEmpty(asKey) OrElse moFile.Sections.Contains(asKey) = False Then
            mnuMapExportSection.Enabled = False
            mnuMapRemoveSection.Enabled = False
            mnuMapSetStart.Enabled = False
            mnuMapSetStop.Enabled = False
        Else
            mnuMapExportSection.Enabled = True
            mnuMapExportSection.Tag = asKey
            mnuMapRemoveSection.Enabled = True
            mnuMapRemoveSection.Tag = asKey
            mnuMapSetStart.Enabled = True
            mnuMapSetStart.Tag = asKey
            mnuMapSetStop.Enabled = True
            mnuMapSetStop.Tag = asKey
        End If
        ' Point is built as (longitude, latitude), so readers take the latitude from Y and the
        ' longitude from X.
        MouseGeoCoordinates = New System.Windows.Point(afLongitude, afLatitude)
        mnuMap.ShowPopup(Control.MousePosition)
    End Sub

    '' handle export request from map
    Private Sub Map_ExportToKML(ByVal asFile As String)
        ' The KML and KMZ exports share WriteKML for the document body and differ only in the
        ' container the KML helper produces.
        KML.ToKML(Workspace.Project, asFile, AddressOf WriteKML)
    End Sub

    '' handle export request from map
    Private Sub Map_ExportToKMZ(ByVal asFile As String)
        KML.ToKMZ(Workspace.Project, asFile, AddressOf WriteKML)
    End Sub

    ''' <summary>
    ''' Creates a section from a map click. It first spans the total section, then its start is
    ''' snapped to the route point nearest the click and its stop to the last distance sample. An
    ''' empty or whitespace-only name cancels, because the input is trimmed.
    ''' </summary>
    Private Sub mnuMapAddSection_ItemClick(ByVal sender As Object, ByVal e As DevExpress.XtraBars.ItemClickEventArgs) Handles mnuMapAddSection.ItemClick
        Dim lsName As String
        Dim lfDistance As Double

        Using loDialog As New InputDialog
            lsName = loDialog.InputBox(Me.ParentForm, Strings.NewSectionName, Strings.ZaldaTix, "").Trim
        End Using

        If lsName.Length > 0 Then
            moFile.AddHistoryItem("Added section '" & lsName & "'")
            Dim loSection As Section = moFile.Sections.Add(lsName)
            loSection.StartLatitude = MouseGeoCoordinates.Y
            loSection.StartLongitude = MouseGeoCoordinates.X

            gvSections.BeginUpdate()
            ' An empty row is added inside BeginUpdate and EndUpdate and filled in afterwards, so
            ' the grid redraws only once.
            Dim loRow = moSectionsTable.Rows.Add()
            loSection.StartIndex = moFile.Sections.TotalSection.StartIndex
            loSection.StopIndex = moFile.Sections.TotalSection.StopIndex
            loRow(eSectionsColumn.Key) = loSection.Key
            loRow(eSectionsColumn.StartLocation) = Reports.Utils.GetLocationValue(moFile, loSection.StartIndex)
            loRow(eSectionsColumn.StopLocation) = Reports.Utils.GetLocationValue(moFile, loSection.StopIndex)
            loRow(eSectionsColumn.Length) = moFile.Distance.GetValue(loSection.StopIndex, miLengthUnit) - moFile.Distance.GetValue(loSection.StartIndex, miLengthUnit)
            loRow(eSectionsColumn.Type) = New ListItem(Of eSectionType)(loSection.Type.ToString, loSection.Type.GetValue)
            loRow(eSectionsColumn.SectionName) = loSection.Name
            gvSections.EndUpdate()

            'set start and stop
            lfDistance = moFile.DistanceOnRoute(loSection.StartLatitude, loSection.StartLongitude)
            ' The grid is sorted by start location, so the new row's handle is looked up by key
            ' rather than assumed to be the last row.
            SetStartDistance(loSection, lfDistance, gvSections.LocateByValue(eSectionsColumn.Key.ToString(), loSection.Key))
            lfDistance = moFile.Distance.Last
            SetStopDistance(loSection, lfDistance, gvSections.LocateByValue(eSectionsColumn.Key.ToString(), loSection.Key))

            gvSections.BestFitColumns()
            SectionChanged()
            InitDefaultSection()
        End If
    End Sub

    ''' <summary>
    ''' The Tag was set to the clicked section's key when the map menu opened.
    ''' </summary>
    Private Sub mnuMapExportSection_ItemClick(ByVal sender As Object, ByVal e As DevExpress.XtraBars.ItemClickEventArgs) Handles mnuMapExportSection.ItemClick
        ExportSelectionsToPPF({CStr(mnuMapExportSection.Tag)})
    End Sub

    Private Sub mnuMapRemoveSection_ItemClick(ByVal sender As Object, ByVal e As DevExpress.XtraBars.ItemClickEventArgs) Handles mnuMapRemoveSection.ItemClick
        RemoveSelections({CStr(mnuMapRemoveSection.Tag)})
    End Sub

    ''' <summary>
    ''' Moves the start to the position where the map was clicked. When that position is valid, the
    ''' start index is snapped to the nearest route point and the grid row is updated. Otherwise
    ''' only the stored coordinates change.
    ''' </summary>
    Private Sub mnuMapSetStart_ItemClick(ByVal sender As Object, ByVal e As DevExpress.XtraBars.ItemClickEventArgs) Handles mnuMapSetStart.ItemClick
        Dim loSection As Section
        Dim lfDistance As Double

        loSection = moFile.Sections(CStr(mnuMapSetStart.Tag))
        loSection.StartLatitude = MouseGeoCoordinates.Y
        loSection.StartLongitude = MouseGeoCoordinates.X

        If loSection.HasValidStartCoordinates = True Then
            lfDistance = moFile.distanceOnRoute(loSection.StartLatitude, loSection.StartLongitude)
            SetStartDistance(loSection, lfDistance, gvSections.LocateByValue(eSectionsColumn.Key.ToString(), loSection.Key))
        End If

        loSection.CreatePath(moFile)
        SectionChanged()
    End Sub

    ''' <summary>
    ''' Counterpart of Set Start for the stop end, snapped through SetStopDistance.
    ''' </summary>
    Private Sub mnuMapSetStop_ItemClick(ByVal sender As Object, ByVal e As DevExpress.XtraBars.ItemClickEventArgs) Handles mnuMapSetStop.ItemClick
        Dim loSection As Section
        Dim lfDistance As Double

        loSection = moFile.Sections(CStr(mnuMapSetStop.Tag))
        loSection.StopLatitude = MouseGeoCoordinates.Y
        loSection.StopLongitude = MouseGeoCoordinates.X

        If loSection.HasValidStopCoordinates Then
            lfDistance = moFile.distanceOnRoute(loSection.StopLatitude, loSection.StopLongitude)
            SetStopDistance(loSection, lfDistance, gvSections.LocateByValue(eSectionsColumn.Key.ToString(), loSection.Key))
        End If

        loSection.CreatePath(moFile)
        SectionChanged()
    End Sub

#Region "Methods"

    ''' <summary>
    ''' The two grid editors are replaced with new repository items after the designer has run.
    ''' Initialize later gives them their numeric masks and spin handlers, and LoadSections assigns
    ''' them to the columns.
    ''' </summary>
    Public Sub New(ByVal aPpfWriterHelper As WriterHelpers,
                   ByVal aProjectExporter As ProjectExporter)
        MyBase.New()

        ' This call is required by the designer.
        InitializeComponent()

        _ppfWriterHelper = aPpfWriterHelper
        _projectExporter = aProjectExporter

        ' Add any initialization after the InitializeComponent() call.
        txtDistance = New RepositoryItemTextEdit
        txtPosition = New RepositoryItemTextEdit

    End Sub

    'enables/disables controls on this tab
    Private Sub EnableControls()

        ' Adding needs a loaded file. Copy, export and remove need a focused row, and
        ' Integer.MinValue is the grid's invalid row handle, meaning nothing is focused.
        tbbSectionsAdd.Enabled = (moFile IsNot Nothing)
        mnuGridAddSection.Enabled = (moFile IsNot Nothing)

        If gvSections.FocusedRowHandle = Integer.MinValue Then
            tbbSectionsCopy.Enabled = False
            mnuGridExportSection.Enabled = False
            mnuGridRemoveSection.Enabled = False
        Else
            mnuGridExportSection.Enabled = True
            mnuGridRemoveSection.Enabled = True
            tbbSectionsCopy.Enabled = True
        End If

    End Sub

#End Region

    ''' <summary>
    ''' Detaches the map and chart handlers only when the control is visible, which pairs each
    ''' removal with the AddHandler calls Show made when it turned visible. Without a map, for
    ''' example where WPF is unavailable, only the chart handler exists.
    ''' </summary>
    Public Overrides Sub Hide()
        If Visible Then
            RemoveHandler ResultsSwitcher.Chart.DrawChartForPrinting, AddressOf Chart_DrawChartForPrinting
            ' Where WPF cannot load (Mono) there is no map.
            If ResultsSwitcher.HasMap Then
                ResultsSwitcher.Map.Legend = Nothing
                RemoveHandler ResultsSwitcher.Map.ContextMenuRequest, AddressOf Map_ContextMenuRequest
                RemoveHandler ResultsSwitcher.Map.ExportToKML, AddressOf Map_ExportToKML
                RemoveHandler ResultsSwitcher.Map.ExportToKMZ, AddressOf Map_ExportToKMZ
            End If
            Visible = False
        End If
        tbbSectionsAdd.Visibility = BarItemVisibility.Never
        tbbSectionsCopy.Visibility = BarItemVisibility.Never
    End Sub

    ''' <summary>
    ''' The switcher is placed under the default-section panel with a 2-pixel gap, as wide as the
    ''' grid, and anchored on all sides so it resizes with this control. Example: a panel at top 0
    ''' with height 30, in a control 500 high, gives Y = 32 and a height of 468.
    ''' </summary>
    Public Overrides Sub Show(ByVal aoRibbon As DevExpress.XtraBars.Ribbon.RibbonControl)
        If Visible = False Then
            ' The map is drawn before its handlers are attached.
            If ResultsSwitcher.HasMap Then DrawMap()

            If ResultsSwitcher.HasMap Then
                AddHandler ResultsSwitcher.Map.ContextMenuRequest, AddressOf Me.Map_ContextMenuRequest
                AddHandler ResultsSwitcher.Map.ExportToKML, AddressOf Me.Map_ExportToKML
                AddHandler ResultsSwitcher.Map.ExportToKMZ, AddressOf Me.Map_ExportToKMZ
            End If

            AddHandler ResultsSwitcher.Chart.DrawChartForPrinting, AddressOf Chart_DrawChartForPrinting
            EditorCharts.DrawSectionsChart(moFile, ResultsSwitcher.Chart.Chart)

            aoRibbon.Pages(0).Groups("editor").Visible = True
            tbbSectionsAdd.Visibility = BarItemVisibility.Always
            tbbSectionsCopy.Visibility = BarItemVisibility.Always
            Controls.Add(Me.ResultsSwitcher)
            ResultsSwitcher.SetBounds(grdSections.Left, pnlDefaultSection.Top + pnlDefaultSection.Height + 2, grdSections.Width, Height - pnlDefaultSection.Top - pnlDefaultSection.Height - 2)
            ResultsSwitcher.Anchor = AnchorStyles.Bottom Or AnchorStyles.Left Or AnchorStyles.Right Or AnchorStyles.Top
            Visible = True
        End If

        ' Runs on every call, so the button states are refreshed even when the control was already
        ' visible.
        EnableControls()
    End Sub

    ''' <summary>
    ''' Builds the ribbon buttons and drop-down menus at runtime and adds them to the "editor" group
    ''' of the first ribbon page. Every popup is given the ribbon's BarManager so that it can be
    ''' shown.
    ''' </summary>
    Public Overrides Sub Initialize(ByVal aoRibbon As DevExpress.XtraBars.Ribbon.RibbonControl)

        Dim loItems As DevExpress.XtraBars.Ribbon.RibbonPageGroupItemLinkCollection

        loItems = aoRibbon.Pages(0).Groups("editor").ItemLinks

        'add buttons to ribbon for adding sections

        mnuSectionsAdd = New PopupMenu
        mnuSectionsAddNew = New BarButtonItem
        mnuSectionsAddFromTemplate = New BarButtonItem

        mnuSectionsAdd.Manager = aoRibbon.Manager
        mnuSectionsAdd.AddItem(mnuSectionsAddNew)
        mnuSectionsAdd.AddItem(mnuSectionsAddFromTemplate)

        tbbSectionsAdd = New BarButtonItem
        ' As a drop-down button, Add opens mnuSectionsAdd, whose BeforePopup enables or disables
        ' the template item.
        tbbSectionsAdd.ButtonStyle = BarButtonStyle.DropDown
        tbbSectionsAdd.DropDownControl = mnuSectionsAdd
        tbbSectionsAdd.LargeGlyph = My.Resources.Add_32
        tbbSectionsAdd.RibbonStyle = Ribbon.RibbonItemStyles.Large
        aoRibbon.Items.Add(tbbSectionsAdd)
        loItems.Add(tbbSectionsAdd)

        'add copy buttons to tool menu
        mnuSectionsCopy = New PopupMenu
        mnuSectionsCopyToTemplate = New BarButtonItem
        mnuSectionsCopyToPPF = New BarButtonItem
        mnuSectionsCopyToProject = New BarButtonItem

        mnuSectionsCopy.Manager = aoRibbon.Manager
        mnuSectionsCopy.AddItem(mnuSectionsCopyToTemplate)
        mnuSectionsCopy.AddItem(mnuSectionsCopyToPPF)
        mnuSectionsCopy.AddItem(mnuSectionsCopyToProject)

        tbbSectionsCopy = New BarButtonItem
        ' ActAsDropDown makes a click anywhere on Copy open its menu, since Copy has no action of
        ' its own.
        tbbSectionsCopy.ActAsDropDown = True
        tbbSectionsCopy.ButtonStyle = BarButtonStyle.DropDown
        tbbSectionsCopy.DropDownControl = mnuSectionsCopy
        tbbSectionsCopy.LargeGlyph = My.Resources.Copy_32
        tbbSectionsCopy.RibbonStyle = Ribbon.RibbonItemStyles.Large
        aoRibbon.Items.Add(tbbSectionsCopy)
        loItems.Add(tbbSectionsCopy)

        'add buttons to map menu
        mnuMap.Manager = aoRibbon.Manager
        mnuMapAddSection.RibbonStyle = Ribbon.RibbonItemStyles.SmallWithText
        mnuMapRemoveSection.RibbonStyle = Ribbon.RibbonItemStyles.SmallWithText
        mnuMap.AddItem(mnuMapAddSection)
        mnuMap.AddItem(mnuMapExportSection)
        mnuMap.AddItem(mnuMapRemoveSection)
        mnuMap.AddItem(mnuMapSetStart)
        mnuMap.AddItem(mnuMapSetStop)

        'add buttons to grid menu
        mnuGrid.Manager = aoRibbon.Manager
        mnuGrid.AddItem(mnuGridAddSection)
        mnuGrid.AddItem(mnuGridExportSection)
        mnuGrid.AddItem(mnuGridExportSections)
        mnuGrid.AddItem(mnuGridRemoveSection)
        mnuGrid.AddItem(mnuGridRemoveSections)

        'fill section types
        cboSectionType.Items.Clear()
        ' Only Generic and Ignore are offered, so the total (Full) type cannot be chosen in the
        ' grid.
        cboSectionType.Items.Add(New ListItem(Of eSectionType)(SectionType.ToString(eSectionType.Generic), eSectionType.Generic))
        cboSectionType.Items.Add(New ListItem(Of eSectionType)(SectionType.ToString(eSectionType.Ignore), eSectionType.Ignore))

        ' UpdateData sets the actual EditMask precision once the file's distance unit is known.
        txtDistance.Mask.MaskType = MaskType.Numeric
        txtDistance.Mask.UseMaskAsDisplayFormat = True
        txtDistance.AllowNullInput = DevExpress.Utils.DefaultBoolean.False
        AddHandler txtDistance.Spin, AddressOf txtDistance_Spin

        txtPosition.AllowNullInput = DevExpress.Utils.DefaultBoolean.False
        txtPosition.Mask.MaskType = MaskType.Numeric
        txtPosition.Mask.UseMaskAsDisplayFormat = True
        AddHandler txtPosition.Spin, AddressOf txtPosition_Spin

        ' Created here because mnuSectionsAdd_BeforePopup and ClearData use it without checking
        ' for Nothing.
        SectionsTemplate = New SectionCollection

    End Sub

    ''' <summary>
    ''' Rebuilds the default-section dropdown. The first entry is the total section under
    ''' TotalSectionKey, followed by each Generic section in collection order, and the stored
    ''' DefaultSectionKey is selected again. Ready is off while this runs, so the index change does
    ''' not write back to the file. Without a file the list is left empty.
    ''' </summary>
    Private Sub InitDefaultSection()

        Ready = False
        ddDefaultSection.Clear()

        If moFile IsNot Nothing Then

            'add total section as an option for default section
            ddDefaultSection.AddItem(Strings.Full, moFile.Sections.TotalSectionKey)

            For Each loSection As Section In moFile.Sections

                'add only generic sections
                If loSection.Type.GetValue = eSectionType.Generic Then
                    ddDefaultSection.AddItem(loSection.Name, loSection.Key)
                End If
            Next

            'set default section index from stored value
            ddDefaultSection.SetCurrentItem(moFile.DefaultSectionKey.GetValue)
        End If

        Ready = True
    End Sub

    'clears the control
    Public Overrides Sub ClearData()

        ' Releases everything tied to the current project: the switcher's contents, the disposed
        ' sections table, the grid binding, the template and the file references.
        If ResultsSwitcher IsNot Nothing Then
            ResultsSwitcher.Clear()
        End If

        If moSectionsTable IsNot Nothing Then
            moSectionsTable.Clear()
            moSectionsTable.Dispose()
            moSectionsTable = Nothing
        End If

        grdSections.DataSource = Nothing
        SectionsTemplate.Clear()
        moEditor = Nothing
        moFile = Nothing
    End Sub

    ''' <summary>
    ''' Reloads everything from the project's editor. An empty FileKey means no file, and only the
    ''' displays are cleared. Otherwise the map and chart are redrawn when the control is visible,
    ''' the masks are set and the grid is rebuilt. The default-section dropdown is refreshed in both
    ''' cases.
    ''' </summary>
    Public Overrides Sub UpdateData()
        Dim lsFormat As String = Nothing

        moEditor = Workspace.Project.Editor

        'set load file
        If moEditor.FileKey.Length = 0 Then
            moFile = Nothing
        Else
            moFile = Workspace.Project.Files(moEditor.FileKey.GetValue)
        End If

        If Workspace.Project.UsingMetric.GetValue Then
            miLengthUnit = Units.eUnit.Meters
        Else
            miLengthUnit = Units.eUnit.Feet
        End If

        If moFile Is Nothing Then
            If ResultsSwitcher IsNot Nothing Then
                ResultsSwitcher.Clear()
            End If
            ' The table is emptied but kept, unlike in ClearData, because the grid is unbound on
            ' the next line anyway.
            If moSectionsTable IsNot Nothing Then
                moSectionsTable.Clear()
            End If
            grdSections.DataSource = Nothing
        Else

            If Visible Then
                If ResultsSwitcher.HasMap Then DrawMap()
                EditorCharts.DrawSectionsChart(moFile, ResultsSwitcher.Chart.Chart)
            End If

            ' Decimal places follow the unit: f2 for feet, f3 for meters and f6 for miles and
            ' kilometers. Example: 1234.5 feet shows as 1234.50. Any other unit leaves the mask
            ' format as Nothing.
            Select Case moFile.Distance.Unit.ID
                Case Units.eUnit.Feet
                    lsFormat = "f2"
                Case Units.eUnit.Meters
                    lsFormat = "f3"
                Case Units.eUnit.Miles
                    lsFormat = "f6"
                Case Units.eUnit.Kilometers
                    lsFormat = "f6"
            End Select
            ' Milepost values always get six decimals, whatever the distance unit.
            If Workspace.Project.UsingMileposts.GetValue() Then
                lsFormat = "f6"
            End If
            txtDistance.Mask.EditMask = lsFormat

            ' Latitude and longitude always get six decimals.
            lsFormat = "f6"
            txtPosition.Mask.EditMask = lsFormat

            LoadSections()

        End If

        InitDefaultSection()

        If Visible Then
            EnableControls()
        End If
    End Sub

    Public Overrides Sub UpdateLanguage()

        tbbSectionsAdd.Caption = Strings.SectionsAdd
        mnuSectionsAddNew.Caption = Strings.SectionsAddNew
        mnuSectionsAddFromTemplate.Caption = Strings.SectionsAddTemplate
        tbbSectionsCopy.Caption = Strings.SectionsCopy
        mnuSectionsCopyToTemplate.Caption = Strings.SectionsCopyToTemplate
        mnuSectionsCopyToPPF.Caption = Strings.SectionsCopyToPPF
        mnuSectionsCopyToProject.Caption = Strings.SectionsCopyToProject
        mnuGridAddSection.Caption = Strings.AddSection
        mnuGridExportSection.Caption = Strings.ExportSection
        mnuGridExportSections.Caption = Strings.ExportSections
        mnuGridRemoveSection.Caption = Strings.RemoveSection
        mnuGridRemoveSections.Caption = Strings.RemoveSections
        mnuGridToClipboard.Caption = Strings.GridCopyToClipboard
        mnuGridToClipboardNoHeaders.Caption = Strings.GridCopyToClipboardNoHeaders
        mnuMapAddSection.Caption = Strings.AddSection
        mnuMapExportSection.Caption = Strings.ExportSection
        mnuMapRemoveSection.Caption = Strings.RemoveSection
        ' These two captions are fixed text rather than entries from Strings.
        mnuMapSetStart.Caption = "Set start position"
        mnuMapSetStop.Caption = "Set stop position"

        lblDefaultSection.Text = Strings.DefaultSection
        ' The dropdown's accessible name follows the localized label text.
        ddDefaultSection.AccessibilityObject.Name = lblDefaultSection.Text

        If ResultsSwitcher IsNot Nothing Then
            ResultsSwitcher.UpdateStrings()
        End If

        gvSections.BestFitColumns()

    End Sub

    ''' <summary>
    ''' Draws layers in this order: the gray route, the total section, Generic sections, Ignore
    ''' sections, start/stop markers, events when the project shows them, and the legend. Nothing is
    ''' drawn after clearing when the file has no route.
    ''' </summary>
    Private Sub DrawMap()

        ResultsSwitcher.Map.ClearOverlays()

        If moFile IsNot Nothing AndAlso moFile.HasRoute Then
            Dim laCoordinatesX = moFile.RouteCoordinateX.GetValues()
            Dim laCoordinatesY = moFile.RouteCoordinateY.GetValues()
            MapUtils.DrawFileRoute(
                laCoordinatesX,
                laCoordinatesY,
                Brushes.DarkGray)

            MapUtils.DrawSection(moFile.Sections.TotalSection)
            DrawSectionsOnMap(eSectionType.Generic)
            DrawSectionsOnMap(eSectionType.Ignore)
            MapUtils.DrawStartStop(ResultsSwitcher.Map, moFile)
            If Workspace.Project.ShowEvents.GetValue Then
                MapUtils.DrawEvents(ResultsSwitcher.Map, moFile)
            End If
            DrawMapLegend()
        End If
    End Sub

    'draws sections on the map
    Private Sub DrawSectionsOnMap(ByVal aiSectionType As eSectionType)
        ' Every section of the given type that already has a Route becomes one polyline. All of
        ' them share one fill and one ZIndex, and each carries the section's key and a ContextMenu
        ' flag in its ExtendedData. Ignore uses ZIndex 3 against 2 for Generic, so Ignore sections
        ' are drawn over Generic ones where they overlap. Any other type leaves the stroke unset
        ' and ZIndex at 0.
        Dim loPolyline As PolylineData
        Dim loFill As MapShapeFill

        'set graphic characteristics
        loFill = New MapShapeFill
        loFill.StrokeThickness = 8
        Dim ZIndex As Integer

        Select Case aiSectionType
            Case eSectionType.Generic
                loFill.Stroke = Brushes.LightSkyBlue
                ZIndex = 2
            Case eSectionType.Ignore
                loFill.Stroke = Brushes.SandyBrown
                ZIndex = 3
        End Select

        Dim eps = New ExtendedPropertySet()
        eps.RegisterProperty("Key", "key", GetType(String), String.Empty)
        eps.RegisterProperty("ContextMenu", "ContextMenu", GetType(Boolean), False)

        ' Sections whose Route is Nothing, for example those without a built path yet, are
        ' skipped.
        For Each loSection As Section In moFile.Sections.Where(Function(aoSection) aoSection.Type.GetValue = aiSectionType AndAlso aoSection.Route IsNot Nothing)
            loPolyline = MapUtils.CreatePolyline(loSection.Route)
            Dim ed = New ExtendedData(eps)
            ed.SetValue("Key", loSection.Key)
            ed.SetValue("ContextMenu", True)
            loPolyline.ExtendedData = ed
            loPolyline.ShapeFill = loFill
            loPolyline.ZIndex = ZIndex
            ResultsSwitcher.Map.AddShape(loPolyline)
        Next
    End Sub

    'draws map legend
    Private Sub DrawMapLegend()
        ' The legend colors match those used for the route and the Generic and Ignore sections in
        ' DrawMap, with white standing for the total section.
        Dim loItems As New List(Of Tuple(Of System.Drawing.Color, String))

        loItems.Add(New Tuple(Of System.Drawing.Color, String)(System.Drawing.Color.DarkGray, Strings.LeadIn & ", " & Strings.LeadOut))
        loItems.Add(New Tuple(Of System.Drawing.Color, String)(System.Drawing.Color.White, moFile.Sections.TotalSection.Name))
        loItems.Add(New Tuple(Of System.Drawing.Color, String)(System.Drawing.Color.LightSkyBlue, SectionType.ToString(eSectionType.Generic)))
        loItems.Add(New Tuple(Of System.Drawing.Color, String)(System.Drawing.Color.SandyBrown, SectionType.ToString(eSectionType.Ignore)))

        ResultsSwitcher.Map.Legend = Utils.CreateLegend(loItems.AsReadOnly)
    End Sub

    'loads section structures into grid
    Private Sub LoadSections()

        ' A new table replaces the previous one each time. Column indices come from
        ' eSectionsColumn, so the table's column order has to match that enum.
        moSectionsTable = Reports.Sections.CreateSectionsTable(moFile, False)
        grdSections.DataSource = moSectionsTable

        gvSections.Columns(eSectionsColumn.Key).Visible = False
        gvSections.Columns(eSectionsColumn.Type).ColumnEdit = cboSectionType
        gvSections.Columns(eSectionsColumn.StartLocation).ColumnEdit = txtDistance
        ' The ascending sort on start location means grid row handles do not follow table order.
        ' Other methods therefore find rows with LocateByValue on the Key column.
        gvSections.Columns(eSectionsColumn.StartLocation).SortOrder = ColumnSortOrder.Ascending
        gvSections.Columns(eSectionsColumn.StopLocation).ColumnEdit = txtDistance
        gvSections.Columns(eSectionsColumn.StartLatitude).ColumnEdit = txtPosition
        gvSections.Columns(eSectionsColumn.StartLongitude).ColumnEdit = txtPosition
        gvSections.Columns(eSectionsColumn.StopLatitude).ColumnEdit = txtPosition
        gvSections.Columns(eSectionsColumn.StopLongitude).ColumnEdit = txtPosition

        'lock the section length column since calculated
        gvSections.Columns(eSectionsColumn.Length).OptionsColumn.AllowEdit = False
        gvSections.Columns(eSectionsColumn.Length).OptionsColumn.ReadOnly = True

        grdSections.UpdateColumnFormats()
        gvSections.BestFitColumns()
    End Sub

    ''' <summary>
    ''' Snaps a start location to the nearest sample index, searching mileposts when the project
    ''' uses them and distances otherwise. The grid shows the snapped value, not the typed one.
    ''' Example: with distances 0, 10 and 20, typing 13 selects index 1, and the cell shows 10.
    ''' </summary>
    Private Sub SetStartDistance(ByVal aoSection As Section, ByVal afDistance As Double, ByVal aiGridRow As Integer)
        Dim lfValue As Double
        Dim loPosition As PointD

        Ready = False

        If Workspace.Project.UsingMileposts.GetValue Then
            aoSection.StartIndex = moFile.Mileposts.FindNearestIndex(afDistance)
            lfValue = moFile.Mileposts.GetValue(aoSection.StartIndex)
        Else
            aoSection.StartIndex = moFile.Distance.FindNearestIndex(afDistance)
            lfValue = moFile.Distance.GetValue(aoSection.StartIndex)
        End If
        moFile.AddHistoryItem("Start location for " & aoSection.Name & Strings.HistoryChangedTo & lfValue.ToString(Globalization.CultureInfo.CurrentCulture) & " " & Workspace.Project.LocationText)

        gvSections.SetRowCellValue(aiGridRow, gvSections.Columns(eSectionsColumn.StartLocation), lfValue)

        'set section length
        lfValue = moFile.Distance.GetValue(aoSection.StopIndex, miLengthUnit) - moFile.Distance.GetValue(aoSection.StartIndex, miLengthUnit)
        gvSections.SetRowCellValue(aiGridRow, gvSections.Columns(eSectionsColumn.Length), lfValue)

        'set start x and y value
        loPosition = moFile.CoordinateOnRoute(aoSection.StartIndex)

        ' Coordinates are overwritten only when the route has a non-zero position at the snapped
        ' index. Files with no position data keep the coordinates that were entered.
        If loPosition.IsNotZero Then
            aoSection.StartLatitude = loPosition.Y
            aoSection.StartLongitude = loPosition.X
            gvSections.SetRowCellValue(aiGridRow, gvSections.Columns(eSectionsColumn.StartLatitude), aoSection.StartLatitude)
            gvSections.SetRowCellValue(aiGridRow, gvSections.Columns(eSectionsColumn.StartLongitude), aoSection.StartLongitude)
        End If

        aoSection.CreatePath(moFile)
        ' Commits the cell writes above to the DataTable row.
        gvSections.UpdateCurrentRow()
        ' Re-sorts the file's sections after the start has moved. SetStopDistance does not
        ' re-sort.
        moFile.Sections.Sort()

        Ready = True
    End Sub

    ''' <summary>
    ''' Counterpart of SetStartDistance for the stop index. It updates the stop value, the length
    ''' and the stop coordinates in the given grid row, and rebuilds the path.
    ''' </summary>
    Private Sub SetStopDistance(ByVal aoSection As Section, ByVal afDistance As Double, ByVal aiGridRow As Integer)
        Dim lfValue As Double
        Dim loPosition As PointD

        Ready = False

        If Workspace.Project.UsingMileposts.GetValue Then
            aoSection.StopIndex = moFile.Mileposts.FindNearestIndex(afDistance)
            lfValue = moFile.Mileposts.GetValue(aoSection.StopIndex)
        Else
            aoSection.StopIndex = moFile.Distance.FindNearestIndex(afDistance)
            lfValue = moFile.Distance.GetValue(aoSection.StopIndex)
        End If
        moFile.AddHistoryItem("Stop location for " & aoSection.Name & Strings.HistoryChangedTo & lfValue.ToString(Globalization.CultureInfo.CurrentCulture) & " " & Workspace.Project.LocationText)

        gvSections.SetRowCellValue(aiGridRow, gvSections.Columns(eSectionsColumn.StopLocation), lfValue)

        'set section length
        lfValue = moFile.Distance.GetValue(aoSection.StopIndex, miLengthUnit) - moFile.Distance.GetValue(aoSection.StartIndex, miLengthUnit)
        gvSections.SetRowCellValue(aiGridRow, gvSections.Columns(eSectionsColumn.Length), lfValue)

        'set stop x and y value
        loPosition = moFile.CoordinateOnRoute(aoSection.StopIndex)

        If loPosition.IsNotZero Then
            aoSection.StopLatitude = loPosition.Y
            aoSection.StopLongitude = loPosition.X
            gvSections.SetRowCellValue(aiGridRow, gvSections.Columns(eSectionsColumn.StopLatitude), aoSection.StopLatitude)
            gvSections.SetRowCellValue(aiGridRow, gvSections.Columns(eSectionsColumn.StopLongitude), aoSection.StopLongitude)
        End If

        aoSection.CreatePath(moFile)
        Ready = True
    End Sub

    ''' <summary>
    ''' Shared so that the KML helper can call it with any project. The file is looked up again
    ''' through the project's editor key instead of using moFile. It writes a Document with four
    ''' styles, then a Folder with the file's start/stop, the route, the total section, Generic
    ''' sections in the "Generic" style, Ignore sections in the "LeaveOut" style, and the events.
    ''' </summary>
    Private Shared Sub WriteKML(ByVal aoProject As Project, ByVal aoStream As Stream)
        Dim loFile As DataFile = aoProject.Files(aoProject.Editor.FileKey.GetValue)

        Using loXml = KML.CreateXmlWriter(aoStream)
            loXml.WriteStartElement("Document")
            loXml.WriteElementString("name", aoProject.Title & " - " & Strings.Editor & " - " & Strings.Sections)
            loXml.WriteElementString("open", "1")
            KML.WriteStyle(loXml, "route", System.Drawing.Color.Gainsboro, 6)
            KML.WriteStyle(loXml, "Generic", System.Drawing.Color.LightSkyBlue, 6)
            KML.WriteStyle(loXml, "LeaveOut", System.Drawing.Color.SandyBrown, 6)
            ' The total section's style takes its color from the current chart template's
            ' background.
            KML.WriteStyle(loXml, "TotalSection", Workspace.Options.CurrentChartTemplate.BackgroundColor, 6)

            loXml.WriteStartElement("Folder")
            loXml.WriteElementString("name", loFile.Name)
            KML.WriteFileStartStop(loXml, loFile)
            KML.WriteRoute(loXml, loFile)

            KML.WriteSection(loXml, loFile.Sections.TotalSection, "TotalSection")

            For Each loSection As Section In loFile.Sections.Where(Function(aoSection) aoSection.Type.GetValue = eSectionType.Generic)
                KML.WriteSection(loXml, loSection, "Generic")
            Next

            For Each loSection As Section In loFile.Sections.Where(Function(aoSection) aoSection.Type.GetValue = eSectionType.Ignore)
                KML.WriteSection(loXml, loSection, "LeaveOut")
            Next

            KML.WriteEvents(loXml, loFile)
            ' These calls close the Folder and the Document in reverse order of opening.
            loXml.WriteEndElement()
            loXml.WriteEndElement()
            loXml.WriteEndElement()
        End Using
    End Sub

    'Description: handles when a section has changed

    Private Sub SectionChanged()
        If ResultsSwitcher.HasMap Then DrawMap()
        EditorCharts.DrawSectionsChart(moFile, ResultsSwitcher.Chart.Chart)
    End Sub

    'Description: adds a new section

    Private Sub AddSectionNew()
        Dim lsName As String
        Dim loRow As DataRow
        Dim loSection As Section

        Using loDialog As New InputDialog
            lsName = loDialog.InputBox(Me.ParentForm, Strings.NewSectionName, Strings.ZaldaTix, "").Trim
        End Using

        If lsName.Length > 0 Then
            moFile.AddHistoryItem("Added section '" & lsName & "'")
            loRow = moSectionsTable.NewRow
            loSection = moFile.Sections.Add(lsName)
            loSection.StartIndex = moFile.Sections.TotalSection.StartIndex
            loSection.StopIndex = moFile.Sections.TotalSection.StopIndex
            loRow(eSectionsColumn.Key) = loSection.Key
            loRow(eSectionsColumn.StartLocation) = Reports.Utils.GetLocationValue(moFile, loSection.StartIndex)
            loRow(eSectionsColumn.StopLocation) = Reports.Utils.GetLocationValue(moFile, loSection.StopIndex)
            loRow(eSectionsColumn.Length) = moFile.Distance.GetValue(loSection.StopIndex, miLengthUnit) - moFile.Distance.GetValue(loSection.StartIndex, miLengthUnit)
            loRow(eSectionsColumn.Type) = New ListItem(Of eSectionType)(loSection.Type.ToString, loSection.Type.GetValue)
            loRow(eSectionsColumn.SectionName) = loSection.Name
            moSectionsTable.Rows.Add(loRow)
            gvSections.BestFitColumns()
            InitDefaultSection()

            SectionChanged()
        End If
    End Sub

    ''' <summary>
    ''' The keys arrive as a finished array, so deleting grid rows inside the loop does not change
    ''' the set being removed. The name is read before removal so the history text can include it.
    ''' After the batch, the default list and buttons are refreshed, and the newly focused row is
    ''' selected again.
    ''' </summary>
    Private Sub RemoveSelections(ByVal asSectionKeys As IEnumerable(Of String))

        gvSections.BeginUpdate()

        For Each lsSectionKey As String In asSectionKeys
            Dim lsSection = moFile.Sections(lsSectionKey).Name

            moFile.Sections.Remove(lsSectionKey)
            moFile.AddHistoryItem("Section '" & lsSection & "' removed.")

            ' Rows are located by key because the start-location sort makes their handles differ
            ' from the table order.
            gvSections.DeleteRow(gvSections.LocateByValue(eSectionsColumn.Key.ToString(), lsSectionKey))
        Next

        gvSections.EndUpdate()
        SectionChanged()
        InitDefaultSection()
        EnableControls()

        If gvSections.FocusedRowHandle <> Integer.MinValue Then
            gvSections.SelectRow(gvSections.FocusedRowHandle)
        End If
    End Sub

    ''' <summary>
    ''' Asks for a folder once and writes one file per section, named after the file and the
    ''' section. Example: file Run1 and section Bridge give Run1_Bridge.ppf. Cancelling the folder
    ''' dialog stops the export, and a chosen folder becomes the next default.
    ''' </summary>
    Private Sub ExportSelectionsToPPF(asSectionKeys As IEnumerable(Of String))
        Dim lsPath As String = Nothing

        Using loDialog As New FolderBrowserDialog
            loDialog.SelectedPath = Workspace.DialogPath

            If loDialog.ShowDialog = DialogResult.OK Then
                lsPath = loDialog.SelectedPath
                Workspace.DialogPath = lsPath
            End If
        End Using

        If String.IsNullOrEmpty(lsPath) Then
            Return
        End If

        For Each loSectionKey As String In asSectionKeys
            Dim lsFile As String = $"{moFile.Name}_{moFile.Sections(loSectionKey).Name}.ppf"
            Dim lsFilePath As String = Nothing
            ' Path.Combine can throw on characters that are not allowed in paths. That case is
            ' turned into an empty path and handled by the warning below.
            Try
                lsFilePath = System.IO.Path.Combine(lsPath, lsFile)
            Catch
                lsFilePath = ""
            End Try
            If String.IsNullOrEmpty(lsFilePath) Then
                ' OK skips only this section, and Cancel abandons the remaining ones.
                If WindowsUtils.ShowMessageBox(Me,
                                           $"File name contains invalid text. Rename the file and/or section.{Environment.NewLine}{lsFile}",
                                           Strings.ZaldaTix,
                                           MessageBoxButtons.OKCancel,
                                           MessageBoxIcon.Warning) <> DialogResult.Cancel Then
                    Continue For
                Else
                    Return
                End If
            End If
            Dim lbError As Boolean = False
            Try
                ' A False return and an exception are treated alike, and the exception is also
                ' logged. The user can then continue with the next section or cancel the rest.
                If Not _ppfWriterHelper.WriteSectionAsFile(moFile, loSectionKey, lsFilePath) Then
                    lbError = True
                End If
            Catch ex As Exception
                Instrumentation.AddException(ex, GetType(ucEditorSections))
                lbError = True
            End Try
            If lbError Then
                If WindowsUtils.ShowMessageBox(Me,
                                           $"{Strings.ErrorExportSection}{Environment.NewLine}{lsFile}",
                                           Strings.ZaldaTix,
                                           MessageBoxButtons.OKCancel,
                                           MessageBoxIcon.Warning) = DialogResult.Cancel Then
                    Return
                End If
            End If

        Next

    End Sub

    ''' <summary>
    ''' Asks for a .pvp file name and exports all the given sections into it in a single call. An
    ''' empty name means the dialog was cancelled. A failure marks the telemetry activity as an
    ''' error before the warning is shown.
    ''' </summary>
    Private Sub ExportSelectionsToProject(asSectionKeys As IEnumerable(Of String))
        Dim asFile As String
        Dim lbResult As Boolean

        asFile = Utils.AskFileSaveName(Me.ParentForm, "pvp", "ZaldaTix Project (*.pvp)|*.pvp", "")

        If String.IsNullOrEmpty(asFile) = False Then
            Using loActivity = TelemetryUtils.Instrumentation.StartActivity($"{NameOf(ucEditorSections)}.{NameOf(ExportSelectionsToProject)}")
                lbResult = _projectExporter.ExportSectionsToProject(Workspace.Project,
                                                                    asFile,
                                                                    moFile,
                                                                    asSectionKeys)
                If lbResult = False Then
                    ' The null-conditional operator covers the case where StartActivity returns
                    ' Nothing.
                    loActivity?.SetStatus(ActivityStatusCode.Error)
                End If
            End Using
            If lbResult = False Then
                WindowsUtils.ShowMessageBox(Me,
                    Strings.ErrorExportSection,
                    Strings.ZaldaTix,
                    MessageBoxButtons.OKCancel,
                    MessageBoxIcon.Warning)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Returns the Key values of the selected rows as an array, which stays fixed when rows are
    ''' later deleted. The array is sized from SelectedRowsCount, so with no selection it is empty
    ''' and the loop does not run. Keys are converted with the invariant culture.
    ''' </summary>
    Private Function SelectedRowKeys() As IEnumerable(Of String)
        Dim lasSectionKeys(gvSections.SelectedRowsCount - 1) As String
        Dim liaGridSelectedRows() As Integer
        Dim loSectionColumn As GridColumn

        loSectionColumn = gvSections.Columns(eSectionsColumn.Key.ToString)
        liaGridSelectedRows = gvSections.GetSelectedRows()

        For liRow = 0 To gvSections.SelectedRowsCount - 1
            lasSectionKeys(liRow) = Convert.ToString(gvSections.GetRowCellValue(liaGridSelectedRows(liRow), loSectionColumn), Globalization.CultureInfo.InvariantCulture)
        Next

        Return lasSectionKeys
    End Function

End Class
