' Edits the sections of the project editor's current profile file through a grid, a map and a
' chart that are kept in step. UpdateData resolves the file from the editor's key and fills the
' grid through LoadSections. Show attaches the map and chart handlers on the shared results
' switcher, and Hide detaches them. Grid edits, map menu clicks and ribbon commands change the
' file's Section objects, add history items to the file, and then call SectionChanged, which saves
' the file and redraws the map and chart. EventsCanFire is cleared while the code itself writes to
' the grid or the default-section list, so the change handlers do not react to those writes.
' Initialize must run before the menus or SectionTemplate are used.
Imports System.ComponentModel
Imports System.IO
Imports System.Xml

Imports DevExpress.Data
Imports DevExpress.Utils
Imports DevExpress.Utils.Drawing
Imports DevExpress.XtraBars
Imports DevExpress.XtraBars.Ribbon
Imports DevExpress.XtraEditors.Container
Imports DevExpress.XtraEditors.Controls
Imports DevExpress.XtraEditors.Mask
Imports DevExpress.XtraEditors.Repository
Imports DevExpress.XtraGrid.Columns
Imports DevExpress.XtraGrid.Views.Base
Imports DevExpress.XtraGrid.Views.Grid

Imports LORDATIX
Imports LORDATIX.Profiles
Imports LORDATIX.ValueTypeExtensions
Imports LORDATIX.UI.Win

Imports ZaldaTix.Reports
Imports ZaldaTix.Win

Namespace ZaldaTix.WinForms
''' <summary>
''' The control for viewing and editing sections on a file.
''' </summary>
''' <remarks>
''' </remarks>
Partial Friend NotInheritable Class ucEditorSections
    Inherits IContentControl

    ''' <summary>
    ''' Creates the two numeric repository editors right after the designer code. Initialize
    ''' configures them, UpdateData sets their edit masks and LoadSections attaches them to grid
    ''' columns, so they must exist before any of those run.
    ''' </summary>
    Public Sub New()

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        cboStartIndex = New RepositoryItemTextEdit
        cboStopIndex = New RepositoryItemTextEdit

    End Sub

#Region "private fields"

    ''' <summary>
    ''' Unit used for the read-only length column. UpdateData sets it to meters for metric projects
    ''' and to feet otherwise.
    ''' </summary>
    Private meDistanceUnit As eUnit
    ''' <summary>
    ''' The file whose sections are shown. It is Nothing when the editor has no file key and after
    ''' ClearData.
    ''' </summary>
    Private moFile As LORDATIX.Profiles.File
    Private moEditor As Common.Editor
    ''' <summary>
    ''' Backing table for the grid, rebuilt by LoadSections. The index-based code in this class
    ''' relies on its column order: 0 key, 1 start, 2 stop, 3 length, 4 and 5 start latitude and
    ''' longitude, 6 and 7 stop latitude and longitude, 8 type, 9 name.
    ''' </summary>
    Private dtbSections As DataTable

#Region "Section Map fields"
    ''' <summary>
    ''' Ribbon split button built at run time in Initialize. Its click adds a section and its arrow
    ''' opens mnuSectionsAdd.
    ''' </summary>
    Private WithEvents tbbSectionsAdd As BarButtonItem
    Private WithEvents mnuSectionsAdd As PopupMenu
    Private WithEvents mnuSectionsAddNew As BarButtonItem
    Private WithEvents mnuSectionsAddFromTemplate As BarButtonItem
    ''' <summary>
    ''' Numeric editors shared by several grid columns. Initialize sets their mask type and null
    ''' handling, and UpdateData sets the mask text for the file's units.
    ''' </summary>
    Private cboStartIndex As RepositoryItemTextEdit
    Private cboStopIndex As RepositoryItemTextEdit
    Private tbbSectionsCopy As BarButtonItem
    Private mnuSectionsCopy As PopupMenu
    Private WithEvents mnuSectionsCopyToTemplate As BarButtonItem
    Private WithEvents mnuSectionsCopyToPPF As BarButtonItem
    Private WithEvents mnuSectionsCopyToProject As BarButtonItem
    ''' <summary>
    ''' Right-click menu for the map. Its section items act on the key that Map_ContextMenuRequest
    ''' stores in their Tag.
    ''' </summary>
    Private mnuMap As New PopupMenu
    Private WithEvents mnuMapAddSection As New BarButtonItem
    Private WithEvents mnuMapRemoveSection As New BarButtonItem
    Private WithEvents mnuMapExportSection As New BarButtonItem
    Private WithEvents mnuMapSetStart As New BarButtonItem
    Private WithEvents mnuMapSetStop As New BarButtonItem
#End Region

#Region "Grid fields"
    ''' <summary>
    ''' Right-click menu for the grid. PopupMenuShowing switches between the single-row and
    ''' multi-row variants of export and remove.
    ''' </summary>
    Private WithEvents mnuGrid As New PopupMenu
    Private WithEvents mnuGridAddSection As New BarButtonItem
    Private WithEvents mnuGridRemoveSection As New BarButtonItem
    Private WithEvents mnuGridRemoveSections As New BarButtonItem
    Private WithEvents mnuGridExportSection As New BarButtonItem
    Private WithEvents mnuGridExportSections As New BarButtonItem
    Private WithEvents mnuGridToClipboard As New BarButtonItem
    Private WithEvents mnuGridToClipboardNoHeaders As New BarButtonItem
#End Region

    ''' <summary>
    ''' Sections captured by copy-to-template and added again by add-from-template. It is created in
    ''' Initialize and emptied by ClearData.
    ''' </summary>
    Private Property SectionTemplate As SectionCollection
    ''' <summary>
    ''' Location of the last right-click on the map, kept because the map menu item handlers run
    ''' after the context menu request has returned.
    ''' </summary>
    Private Property MapClickPoint As Windows.Point

#End Region

    ''' <summary>
    ''' Declared WithEvents so that assigning Switcher also hooks FileNameRequested. The map and
    ''' chart inside the switcher are hooked only while this control is shown.
    ''' </summary>
    Private WithEvents moResultsSwitcher As ucResultsSwitcher
    Friend Property Switcher As ucResultsSwitcher
        Get
            Return moResultsSwitcher
        End Get
        Set(ByVal value As ucResultsSwitcher)
            moResultsSwitcher = value
        End Set
    End Property

#Region "Map Events"
    ''' <summary>
    ''' Supplies the suggested export file name as the project title followed by the editor and
    ''' sections captions. WriteKML uses the same text as the document name.
    ''' </summary>
    Private Sub moResultsSwitcher_FileNameRequested(ByRef fileName As String) Handles moResultsSwitcher.FileNameRequested
        fileName = Common.Application.Project.Title & " - " & My.Resources.Strings.Editor & " - " & My.Resources.Strings.Sections
    End Sub

#End Region


#Region "Section Events"

    ''' <summary>
    ''' Posts the combo's value into the cell as soon as it changes, so CellValueChanged applies the
    ''' new type without waiting for the editor to close.
    ''' </summary>
    Private Sub cboSectionType_EditValueChanged(ByVal sender As Object,
                                                ByVal e As EventArgs) _
                                            Handles cboSectionType.EditValueChanged
        If EventsCanFire Then
            gvSections.PostEditor()
        End If
    End Sub

    ''' <summary>
    ''' Stores the chosen key as the file's default section and saves the file. InitDefaultSection
    ''' clears EventsCanFire while it refills the list, so refilling does not cause a save.
    ''' </summary>
    Private Sub ddDefaultSection_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs) Handles ddDefaultSection.SelectedIndexChanged
        If EventsCanFire Then
            Utils.AddTrace("ucEditorSections", "ddDefaultSection_SelectedIndexChanged")
            moFile.DefaultSectionKey.SetValue(ddDefaultSection.SelectedStringItem.Value)
            Common.Application.Project.SaveUpdatedFile(moFile)
        End If
    End Sub

    ''' <summary>
    ''' Marking the spin as handled stops the arrow keys and mouse wheel from stepping the distance
    ''' value.
    ''' </summary>
    Private Sub txtDistance_Spin(ByVal sender As Object, ByVal e As SpinEventArgs)
        e.Handled = True
    End Sub

    ''' <summary>
    ''' Same suppression for the second numeric editor.
    ''' </summary>
    Private Sub txtPosition_Spin(ByVal sender As Object, ByVal e As SpinEventArgs)
        e.Handled = True
    End Sub

    ''' <summary>
    ''' Uses the same prompt-and-append path as the ribbon add button and the add menu.
    ''' </summary>
    Private Sub mnuGridAddSection_ItemClick(ByVal sender As Object, ByVal e As ItemClickEventArgs) Handles mnuGridAddSection.ItemClick
        Utils.AddTrace(Name, "mnuGridAddSection_ItemClick")
        AddSectionNew()
    End Sub

    ''' <summary>
    ''' The single and plural export items do the same thing on the selection. Both exist only so
    ''' PopupMenuShowing can show a caption that matches the selection count.
    ''' </summary>
    Private Sub mnuGridExportSection_ItemClick(ByVal sender As Object, ByVal e As ItemClickEventArgs) Handles mnuGridExportSection.ItemClick
        Utils.AddTrace(Name, "mnuGridExportSection_ItemClick")
        ExportSelectionsToPPF(SelectedRowKeys())
    End Sub

    Private Sub mnuGridExportSections_ItemClick(ByVal sender As Object, ByVal e As ItemClickEventArgs) Handles mnuGridExportSections.ItemClick
        Utils.AddTrace(Name, "mnuGridExportSections_ItemClick")
        ExportSelectionsToPPF(SelectedRowKeys())
    End Sub

    ''' <summary>
    ''' Removes every selected row's section, whichever of the two remove items was clicked.
    ''' </summary>
    Private Sub mnuGridRemoveSection_ItemClick(ByVal sender As Object, ByVal e As ItemClickEventArgs) Handles mnuGridRemoveSection.ItemClick
        Utils.AddTrace(Name, "mnuGridRemoveSection_ItemClick")
        RemoveSelections(SelectedRowKeys())
    End Sub

    Private Sub mnuGridRemoveSections_ItemClick(ByVal sender As Object, ByVal e As ItemClickEventArgs) Handles mnuGridRemoveSections.ItemClick
        Utils.AddTrace(Name, "mnuGridRemoveSections_ItemClick")
        RemoveSelections(SelectedRowKeys())
    End Sub

    ''' <summary>
    ''' Copies the entire grid view contents to the clipboard.
    ''' </summary>
    Private Sub mnuGridToClipboard_ItemClick(ByVal sender As Object, ByVal e As ItemClickEventArgs) Handles mnuGridToClipboard.ItemClick
        grdSections.CopyToClipboard(True)
    End Sub

    ''' <summary>
    ''' Copies the entire grid view contents without headers to the clipboard.
    ''' </summary>
    Private Sub mnuGridToClipboardNoHeaders_ItemClick(ByVal sender As Object, ByVal e As ItemClickEventArgs) Handles mnuGridToClipboardNoHeaders.ItemClick
        grdSections.CopyToClipboard(False)
    End Sub

#End Region


#Region "gvSections GridView Events"

    ''' <summary>
    ''' This event can change the name of the section in the top drop down box so ensure to update it.
    ''' </summary>
    Private Sub gvSections_CellValueChanged(ByVal sender As Object,
                                            ByVal e As CellValueChangedEventArgs) _
                                        Handles gvSections.CellValueChanged
        ' The guard makes the handler ignore its own writes. SetStartDistance and SetStopDistance
        ' call SetRowCellValue on the same row, which raises this event again.
        If EventsCanFire Then
            EventsCanFire = False

            ' The hidden key column links the grid row to its Section in the file's collection.
            Dim skey As String = _
                Convert.ToString(gvSections.GetRowCellValue _
                                    (e.RowHandle, Common.TableColumns.eSectionsColumn.Key.ToString))

            Dim foSection As Section
            foSection = moFile.Sections(skey)
            ' Columns are dispatched by absolute index, so these numbers must follow the column
            ' order of the sections table.
            If e.Column.AbsoluteIndex = 8 Then ' Type value changed
                Dim oListItem As ListItem(Of eSectionType) = _
                    CType(e.Value, ListItem(Of eSectionType))
                ' Records the old and new type text in the file history before the value changes.
                moFile.AddHistoryItem(My.Resources.Strings.SectionType & " '" & foSection.Name & My.Resources.Strings.HistoryItem.PeriodString,
                                      foSection.Type.ToString, oListItem.Text)
                foSection.Type.SetValue(oListItem.Value)
            ElseIf e.Column.AbsoluteIndex = 9 Then ' Name column
                Dim oText As String = CStr(e.Value)
                moFile.AddHistoryItem(My.Resources.Strings.SectionName, foSection.Name, oText)
                foSection.Name = CStr(e.Value)
                ' A rename changes the text in the default-section list, so the list is rebuilt.
                InitDefaultSection()

            ElseIf e.Column.AbsoluteIndex = 1 Then ' start distance
                ' A typed distance goes through SetStartDistance. It snaps the value to a sample
                ' index and rewrites the start cell, the length and the start coordinates from
                ' that index.
                SetStartDistance(foSection, Convert.ToDouble(e.Value), e.RowHandle)

            ElseIf e.Column.AbsoluteIndex = 2 Then ' stop distance
                SetStopDistance(foSection, Convert.ToDouble(e.Value), e.RowHandle)

            ElseIf e.Column.AbsoluteIndex = 4 Then ' start latitude
                moFile.AddHistoryItem(My.Resources.Strings.StartLatitudeOf & " '" & foSection.Name _
                                               & My.Resources.Strings.HistoryChangedTo & _
                                              (e.Value).ToString)

                ' A coordinate edit moves the start index to the route distance of the new point
                ' only when both start coordinates are valid. For example, editing the latitude
                ' while the longitude is still unset leaves the index alone, but the path is
                ' rebuilt either way.
                foSection.StartLatitude = Convert.ToSingle(e.Value)
                If foSection.HasValidStartCoordinates Then
                    Dim distance As Single
                    distance = moFile.DistanceOnRoute(foSection.StartLatitude, foSection.StartLongitude)
                    SetStartDistance(foSection, distance, e.RowHandle)
                End If
                foSection.CreatePath(moFile)

            ElseIf e.Column.AbsoluteIndex = 5 Then ' start longitude
                moFile.AddHistoryItem(My.Resources.Strings.StartLongitudeOf & " '" & foSection.Name _
                                               & My.Resources.Strings.HistoryChangedTo & _
                                              (e.Value).ToString)
                foSection.StartLongitude = Convert.ToSingle(e.Value)
                If foSection.HasValidStartCoordinates Then
                    Dim distance As Single
                    distance = moFile.DistanceOnRoute(foSection.StartLatitude, foSection.StartLongitude)
                    SetStartDistance(foSection, distance, e.RowHandle)
                End If
                foSection.CreatePath(moFile)

            ElseIf e.Column.AbsoluteIndex = 6 Then ' stop latitude
                ' Same handling for the stop end: a valid coordinate pair moves the stop index
                ' through SetStopDistance.
                moFile.AddHistoryItem(My.Resources.Strings.StartLatitudeOf & " '" & foSection.Name _
                                               & My.Resources.Strings.HistoryChangedTo & _
                                              (e.Value).ToString)
                foSection.StopLatitude = Convert.ToSingle(e.Value)
                If foSection.HasValidStopCoordinates Then
                    Dim distance As Single
                    distance = moFile.DistanceOnRoute(foSection.StopLatitude, foSection.StopLongitude)
                    SetStopDistance(foSection, distance, e.RowHandle)
                End If
                foSection.CreatePath(moFile)

            ElseIf e.Column.AbsoluteIndex = 7 Then ' stop longitude
                moFile.AddHistoryItem(My.Resources.Strings.StopLongitudeOf & " '" & foSection.Name _
                                               & My.Resources.Strings.HistoryChangedTo & _
                                              (e.Value).ToString)
                foSection.StopLongitude = Convert.ToSingle(e.Value)
                If foSection.HasValidStopCoordinates Then
                    Dim distance As Single
                    distance = moFile.DistanceOnRoute(foSection.StopLatitude, foSection.StopLongitude)
                    SetStopDistance(foSection, distance, e.RowHandle)
                End If
                foSection.CreatePath(moFile)

            End If

            ' Every branch ends here: the columns are refitted, the file is saved and redrawn, and
            ' the guard is lifted again.
            gvSections.BestFitColumns()
            SectionChanged()
            EventsCanFire = True
        End If

    End Sub


    Private Sub gvSections_CustomDrawColumnHeader(ByVal sender As Object,
                                                  ByVal e As ColumnHeaderCustomDrawEventArgs) _
                                              Handles gvSections.CustomDrawColumnHeader
        ' DevExpress 11.2 added a new sorting icon in the column headers. The icon isn't wanted here since the columns
        ' cannot be sorted, so this event handler will remove it if it is present.
        Dim info As HeaderObjectInfoArgs = CType(e.Info, HeaderObjectInfoArgs)
        ' Only the first sort-glyph element found is removed. The bounds are then recalculated so
        ' the header lays out without the glyph.
        Dim toRemove As DrawElementInfo = Nothing
        For Each elem As DrawElementInfo In info.InnerElements
            If TypeOf elem.ElementInfo Is SortedShapeObjectInfoArgs Then
                toRemove = elem
                Exit For
            End If
        Next
        If toRemove IsNot Nothing Then
            info.InnerElements.Remove(toRemove)
            e.Painter.CalcObjectBounds(e.Info)
        End If
    End Sub


    ''' <summary>
    ''' Enables and disables controls.
    ''' </summary>
    Private Sub gvSections_FocusedRowChanged(ByVal sender As Object,
                                             ByVal e As FocusedRowChangedEventArgs) _
                                         Handles gvSections.FocusedRowChanged
        ' Skipped while EventsCanFire is false, as during the code's own grid updates.
        If EventsCanFire Then
            EnableControls()
        End If
    End Sub

    ''' <summary>
    ''' Commits a modified row once the in-place editor closes, so the change reaches the DataTable
    ''' without the user leaving the row.
    ''' </summary>
    Private Sub gvSections_HiddenEditor(ByVal sender As Object, ByVal e As EventArgs) Handles gvSections.HiddenEditor
        If gvSections.FocusedRowModified Then
            gvSections.UpdateCurrentRow()
        End If
    End Sub

    Private Sub gvSections_PopupMenuShowing(ByVal sender As Object,
                                            ByVal e As PopupMenuShowingEventArgs) _
                                        Handles gvSections.PopupMenuShowing
        ' Export and remove are shown only on row menus. The singular items appear for exactly one
        ' selected row and the plural ones for more than one, so three selected rows show the
        ' plural captions. Any other menu type, and a row menu with nothing selected, hides all
        ' four.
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

        ' Shows mnuGrid at the click point, converted from grid coordinates to screen coordinates.
        mnuGrid.ShowPopup(grdSections.PointToScreen(e.Point))
    End Sub

    Private Sub gvSections_ShowingEditor(ByVal sender As Object, ByVal e As CancelEventArgs) Handles gvSections.ShowingEditor
        ' Don't allow editing of Length
        If gvSections.FocusedColumn.FieldName = My.Resources.Strings.Length Then
            ' The Length column is matched by its resource string as the field name. LoadSections
            ' also marks column 3 read-only.
            e.Cancel = True
        End If
    End Sub

    Private Sub gvSections_ValidatingEditor(ByVal sender As Object,
                                            ByVal e As BaseContainerValidateEditorEventArgs) _
                                        Handles gvSections.ValidatingEditor
        ' Checks that start and stop keep their order on the edited row. With mileposts the
        ' required order follows the profiler direction: forward needs start < stop and reverse
        ' needs start > stop. Without mileposts start must always be less than stop. For example,
        ' a forward file with start 12.5 and stop 10.0 fails.
        Dim direction As eDirectionOfTravel = moFile.ProfilerDirection
        Dim milepostsEnabled As Boolean = Common.Application.Project.UsingMileposts.GetValue
        Try
            Select Case gvSections.FocusedColumn.FieldName
                Case Common.TableColumns.eSectionsColumn.StartPosition.ToString
                    Dim value As Double = CDbl(e.Value)
                    Dim nextValue As Double = CDbl(gvSections.GetRowCellValue _
                                                       (gvSections.FocusedRowHandle,
                                                        Common.TableColumns.eSectionsColumn.StopPosition.ToString))
                    ' If the direction is neither Forward nor Reverse, e.Valid keeps the value it
                    ' arrived with.
                    If milepostsEnabled Then
                        If direction = eDirectionOfTravel.Forward Then
                            e.Valid = (value < nextValue)
                        ElseIf direction = eDirectionOfTravel.Reverse Then
                            e.Valid = (value > nextValue)
                        End If
                        If Not e.Valid Then
                            e.ErrorText = My.Resources.Strings.StartMileExceedsEnd
                        End If
                    Else
                        e.Valid = (value < nextValue)
                        If Not e.Valid Then
                            e.ErrorText = My.Resources.Strings.StartDistanceExceedsEnd
                        End If
                    End If

                Case Common.TableColumns.eSectionsColumn.StopPosition.ToString
                    ' The stop column applies the same rules, comparing the row's start with the
                    ' new stop value.
                    Dim prevValue As Double = CDbl(gvSections.GetRowCellValue _
                                                       (gvSections.FocusedRowHandle,
                                                        Common.TableColumns.eSectionsColumn.StartPosition.ToString))
                    Dim value As Double = CDbl(e.Value)
                    If milepostsEnabled Then
                        If direction = eDirectionOfTravel.Forward Then
                            e.Valid = (prevValue < value)
                        ElseIf direction = eDirectionOfTravel.Reverse Then
                            e.Valid = (prevValue > value)
                        End If
                        If Not e.Valid Then
                            e.ErrorText = My.Resources.Strings.StartMileExceedsEnd
                        End If
                    Else
                        e.Valid = (prevValue < value)
                        If Not e.Valid Then
                            e.ErrorText = My.Resources.Strings.StartDistanceExceedsEnd
                        End If
                    End If

                ' Values outside the bounds tested here are rejected with the latitude message.
                Case Common.TableColumns.eSectionsColumn.StartLatitude.ToString,
                     Common.TableColumns.eSectionsColumn.StopLatitude.ToString
                    Dim value As Single = Convert.ToSingle(e.Value)
                    If value < -180 OrElse value > 180 Then
                        e.Valid = False
                    End If
                    If Not e.Valid Then
                        e.ErrorText = My.Resources.Strings.EnterValidLatitude
                    End If

                ' Values outside the bounds tested here are rejected with the longitude message.
                Case Common.TableColumns.eSectionsColumn.StartLongitude.ToString,
                     Common.TableColumns.eSectionsColumn.StopLongitude.ToString
                    Dim value As Single = Convert.ToSingle(e.Value)
                    If value < -90 OrElse value > 90 Then
                        e.Valid = False
                    End If
                    If Not e.Valid Then
                        e.ErrorText = My.Resources.Strings.EnterValidLongitude
                    End If

            End Select

        Catch ex As Exception
            ' A value that cannot be converted throws, and the exception marks the edit invalid
            ' instead of leaving the grid handler.
            e.Valid = False
        End Try
    End Sub

#End Region


#Region "Section Map Events"

    ''' <summary>
    ''' Adds a new section like clicking mnuSectionsAddNew.
    ''' </summary>
    Private Sub tbbSectionsAdd_ItemClick(ByVal sender As Object, ByVal e As ItemClickEventArgs) Handles tbbSectionsAdd.ItemClick
        Utils.AddTrace(Name, "tbbSectionsAdd_ItemClick")
        AddSectionNew()
    End Sub

    Private Sub mnuSectionsAdd_BeforePopup(ByVal sender As Object, ByVal e As CancelEventArgs) Handles mnuSectionsAdd.BeforePopup
        ' Add-from-template is enabled only after copy-to-template has captured at least one
        ' section. SectionTemplate must already exist, so Initialize has to run first.
        mnuSectionsAddFromTemplate.Enabled = (SectionTemplate.Count <> 0)
    End Sub

    Private Sub mnuSectionsAddNew_ItemClick(ByVal sender As Object, ByVal e As ItemClickEventArgs) Handles mnuSectionsAddNew.ItemClick
        Utils.AddTrace(Name, "mnuSectionsAddNew_ItemClick")
        AddSectionNew()
    End Sub

    Private Sub mnuSectionsAddFromTemplate_ItemClick(ByVal sender As Object, ByVal e As ItemClickEventArgs) Handles mnuSectionsAddFromTemplate.ItemClick
        Utils.AddTrace(Name, "mnuSectionsAddFromTemplate_ItemClick")
        ' Each template entry becomes a new Section added to the file. The template itself is
        ' kept, so it can be applied again.
        For Each templateSection As Section In SectionTemplate
            Dim newSection As New Section(templateSection)
            moFile.AddSection(newSection)
        Next

        ' The grid is rebuilt from the file with LoadSections instead of adding the rows one by
        ' one.
        SectionChanged()
        LoadSections()
    End Sub

    Private Sub mnuSectionsCopyToTemplate_ItemClick(ByVal sender As Object, ByVal e As ItemClickEventArgs) Handles mnuSectionsCopyToTemplate.ItemClick
        Utils.AddTrace(Name, "mnuSectionsCopyToTemplate_ItemClick")
        ' Replaces the template with new Section objects built from every section except those of
        ' the Full type.
        SectionTemplate.Clear()
        For Each fileSection As Section In moFile.Sections.Where(Function(sect) sect.Type.GetValue <> eSectionType.Full)
            SectionTemplate.Add(New Section(fileSection))
        Next

    End Sub

    Private Sub mnuSectionsCopyToPPF_ItemClick(ByVal sender As Object, ByVal e As ItemClickEventArgs) Handles mnuSectionsCopyToPPF.ItemClick
        Utils.AddTrace(Name, "mnuSectionsCopyToPPF_ItemClick")
        ' Exports the rows selected in the grid, not every section of the file.
        ExportSelectionsToPPF(SelectedRowKeys())
    End Sub

    Private Sub mnuSectionsCopyToProject_ItemClick(ByVal sender As Object, ByVal e As ItemClickEventArgs) Handles mnuSectionsCopyToProject.ItemClick
        Utils.AddTrace(Name, "mnuSectionsCopyToProject_ItemClick")
        ExportSelectionsToProject(SelectedRowKeys())
    End Sub

    ''' <summary>
    ''' Hooked to the chart in Show. The print copy gets the profile drawing first and the sections
    ''' on top of it.
    ''' </summary>
    Private Sub Chart_DrawChartForPrinting(ByVal chart As ChartEx)
        EditorCharts.DrawProfilesChart(moFile, chart, True)
        EditorCharts.DrawSectionsChart(moFile, chart)
    End Sub

    ''' <summary>
    ''' Receives the clicked location and a section key, which is empty when there is none. With no
    ''' key, only the add item stays enabled. Otherwise each section item is enabled and carries the
    ''' key in its Tag for its click handler.
    ''' </summary>
    Private Sub Map_ContextMenuRequest(ByVal clickLatitude As Double, ByVal clickLongitude As Double, ByVal sectionKey As String)
        If String.IsNullOrEmpty(sectionKey) Then
            mnuMapExportSection.Enabled = False
            mnuMapRemoveSection.Enabled = False
            mnuMapSetStart.Enabled = False
            mnuMapSetStop.Enabled = False
        Else
            mnuMapExportSection.Enabled = True
            mnuMapExportSection.Tag = sectionKey
            mnuMapRemoveSection.Enabled = True
            mnuMapRemoveSection.Tag = sectionKey
            mnuMapSetStart.Enabled = True
            mnuMapSetStart.Tag = sectionKey
            mnuMapSetStop.Enabled = True
            mnuMapSetStop.Tag = sectionKey
        End If

        ' The location is saved because the menu items run after this method returns.
        MapClickPoint = New Windows.Point(clickLatitude, clickLongitude)
        mnuMap.ShowPopup(System.Windows.Forms.Control.MousePosition)
    End Sub

    Private Sub Map_ExportToKML(ByVal filename As String)
        ' Both exports pass WriteKML as the writer callback; only the container format differs.
        KML.ToKML(Common.Application.Project, filename, AddressOf WriteKML)
    End Sub

    Private Sub Map_ExportToKMZ(ByVal filename As String)
        KML.ToKMZ(Common.Application.Project, filename, AddressOf WriteKML)
    End Sub

    Private Sub mnuMapAddSection_ItemClick(ByVal sender As Object, ByVal e As ItemClickEventArgs) Handles mnuMapAddSection.ItemClick
        ' Adds a section named by the user and placed from the map click. The row first gets the
        ' whole-file range; then the start is snapped to the route position nearest the click and
        ' the stop to the last distance sample.
        Dim sectionName As String = InputBox(My.Resources.Strings.NewSectionName, My.Resources.Strings.ZaldaTix)

        ' InputBox returns an empty string on Cancel, so an empty name adds nothing.
        If sectionName.Length > 0 Then ' Not pressing the cancel button with no text entered?
            moFile.AddHistoryItem(My.Resources.Strings.AddedSection & sectionName & My.Resources.Strings.HistoryItem.PeriodString)
            Dim newSection As Section = moFile.Sections.Add(sectionName)
            newSection.StartLatitude = CSng(MapClickPoint.Y)
            newSection.StartLongitude = CSng(MapClickPoint.X)

            ' BeginUpdate holds back repaints while the new row's cells are filled.
            gvSections.BeginUpdate()

            ' Add the section to the Sections datagridview

            Dim dr As DataRow = dtbSections.Rows.Add
            ' The total section's indexes give the row valid start and stop values before
            ' SetStartDistance and SetStopDistance narrow them.
            newSection.StartIndex = moFile.Sections.TotalSection.StartIndex
            newSection.StopIndex = moFile.Sections.TotalSection.StopIndex

            dr.Item(0) = newSection.Key

            If Common.Application.Project.UsingMileposts.GetValue Then
                dr.Item(1) = moFile.Mileposts.ToString(newSection.StartIndex)
                dr.Item(2) = moFile.Mileposts.ToString(newSection.StopIndex)
            Else
                dr.Item(1) = moFile.Distance.ToString(newSection.StartIndex)
                dr.Item(2) = moFile.Distance.ToString(newSection.StopIndex)
            End If

            ' The length is the stop distance minus the start distance in the display unit. For
            ' example, 1500 minus 250 gives 1250 when meters are used.
            dr.Item(3) = moFile.Distance.GetValue(newSection.StopIndex, meDistanceUnit) -
                         moFile.Distance.GetValue(newSection.StartIndex, meDistanceUnit)
            dr.Item(8) = New ListItem(Of eSectionType)(newSection.Type.ToString, newSection.Type.GetValue)
            dr.Item(9) = newSection.Name

            gvSections.EndUpdate()

            Dim d As Single = moFile.DistanceOnRoute(newSection.StartLatitude, newSection.StartLongitude)
            ' The row handle is looked up by key because the grid sorts on start, so the new row's
            ' position is not known in advance.
            SetStartDistance(newSection, d, gvSections.LocateByValue(Common.TableColumns.eSectionsColumn.Key.ToString(), newSection.Key))

            ' The stop is set to the last value of the file's distance data.
            d = CSng(moFile.Distance.Last)
            SetStopDistance(newSection, d, gvSections.LocateByValue(Common.TableColumns.eSectionsColumn.Key.ToString(), newSection.Key))

            gvSections.BestFitColumns()
            SectionChanged()
            ' The new Generic section must appear in the default-section list, so the list is
            ' rebuilt.
            InitDefaultSection()

        End If
    End Sub

    Private Sub mnuMapExportSection_ItemClick(ByVal sender As Object, ByVal e As ItemClickEventArgs) Handles mnuMapExportSection.ItemClick
        Utils.AddTrace(Name, "mnuMapExportSection_ItemClick")
        ' Exports only the section the map menu was opened on, using the key stored in the item's
        ' Tag.
        ExportSelectionsToPPF(New String() {CStr(mnuMapExportSection.Tag)})
    End Sub

    Private Sub mnuMapRemoveSection_ItemClick(ByVal sender As Object, ByVal e As ItemClickEventArgs) Handles mnuMapRemoveSection.ItemClick
        Utils.AddTrace(Name, "mnuMapRemoveSection_ItemClick")
        ' Reads the key from the export item's Tag, which Map_ContextMenuRequest sets to the same
        ' key as the remove item's Tag.
        RemoveSelections(New String() {CStr(mnuMapExportSection.Tag)})
    End Sub

    Private Sub mnuMapSetStart_ItemClick(ByVal sender As Object, ByVal e As ItemClickEventArgs) Handles mnuMapSetStart.ItemClick
        ' Moves the section start to the clicked location. When the coordinates are valid, the
        ' start index is snapped to the route distance of that point and the grid row is updated
        ' through SetStartDistance.
        Dim foSection As Section = moFile.Sections(CStr(mnuMapSetStart.Tag))
        foSection.StartLatitude = Convert.ToSingle(MapClickPoint.Y)
        foSection.StartLongitude = Convert.ToSingle(MapClickPoint.X)
        If foSection.HasValidStartCoordinates Then
            Dim distance As Single
            distance = moFile.DistanceOnRoute(foSection.StartLatitude, foSection.StartLongitude)
            SetStartDistance(foSection, distance, gvSections.LocateByValue(Common.TableColumns.eSectionsColumn.Key.ToString(), foSection.Key))
        End If
        foSection.CreatePath(moFile)
        SectionChanged()
    End Sub

    Private Sub mnuMapSetStop_ItemClick(ByVal sender As Object, ByVal e As ItemClickEventArgs) Handles mnuMapSetStop.ItemClick
        ' Same as setting the start, applied to the stop end through SetStopDistance.
        Dim foSection As Section = moFile.Sections(CStr(mnuMapSetStop.Tag))
        foSection.StopLatitude = CSng(MapClickPoint.Y)
        foSection.StopLongitude = CSng(MapClickPoint.X)
        If foSection.HasValidStopCoordinates Then
            Dim distance As Single
            distance = moFile.DistanceOnRoute(foSection.StopLatitude, foSection.StopLongitude)
            SetStopDistance(foSection, distance, gvSections.LocateByValue(Common.TableColumns.eSectionsColumn.Key.ToString(), foSection.Key))
        End If
        foSection.CreatePath(moFile)
        SectionChanged()
    End Sub


#End Region

#Region "Private Functions"

    Private Sub EnableControls()

        ' Adding needs a loaded file; copy, export and remove need a focused row. Integer.MinValue
        ' is the grid's invalid row handle, which the grid reports when no row has focus, for
        ' example when it is empty.
        Utils.AddDebugTrace(Name, "EnableControls")

        tbbSectionsAdd.Enabled = moFile IsNot Nothing
        mnuGridAddSection.Enabled = moFile IsNot Nothing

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

    Friend Overrides Sub Hide()
        ' Detaches the handlers that Show attaches and drops the legend, so the shared switcher no
        ' longer calls into this control while it is hidden.
        If Visible Then
            moResultsSwitcher.ResultsMap.Legend = Nothing
            RemoveHandler moResultsSwitcher.ResultsChart.DrawChartForPrinting, AddressOf Chart_DrawChartForPrinting
            RemoveHandler moResultsSwitcher.ResultsMap.ContextMenuRequest, AddressOf Map_ContextMenuRequest
            RemoveHandler moResultsSwitcher.ResultsMap.ExportToKML, AddressOf Map_ExportToKML
            RemoveHandler moResultsSwitcher.ResultsMap.ExportToKMZ, AddressOf Map_ExportToKMZ

            Visible = False
        End If

        ' See the Initialize method to see why the following code is here.
        tbbSectionsAdd.Visibility = BarItemVisibility.Never
        ' The ribbon buttons are hidden on every call, even when the control was already hidden.
        tbbSectionsCopy.Visibility = BarItemVisibility.Never
    End Sub

    Friend Overrides Sub Show(ByVal ribbon As RibbonControl)

        ' Everything here runs only on the first Show after a Hide. It redraws the map, hooks the
        ' map events only when the switcher has a map, hooks chart printing, draws the sections
        ' chart, reveals the ribbon group and docks the switcher.
        If Not Visible Then
            DrawMap()

            If Switcher.HasMap Then
                AddHandler moResultsSwitcher.ResultsMap.ContextMenuRequest, AddressOf Map_ContextMenuRequest
                AddHandler moResultsSwitcher.ResultsMap.ExportToKML, AddressOf Map_ExportToKML
                AddHandler moResultsSwitcher.ResultsMap.ExportToKMZ, AddressOf Map_ExportToKMZ
            End If

            AddHandler moResultsSwitcher.ResultsChart.DrawChartForPrinting, AddressOf Chart_DrawChartForPrinting
            EditorCharts.DrawSectionsChart(moFile, moResultsSwitcher.ResultsChart.GetDataRegion)

            ribbon.Pages(0).Groups("sectionsPageGroup").Visible = True ' I put the name in quotes because the translated values for name changes the value
            tbbSectionsAdd.Visibility = BarItemVisibility.Always
            tbbSectionsCopy.Visibility = BarItemVisibility.Always

            Controls.Add(moResultsSwitcher)
            ' The switcher takes the grid's left edge and width and fills the height below the
            ' default-section panel, with a two-pixel gap. For example, a panel at top 0 with
            ' height 30 in a 600-pixel control gives top 32 and height 568.
            moResultsSwitcher.SetBounds(grdSections.Left, pnlDefaultSection.Top + pnlDefaultSection.Height + 2,
                                grdSections.Width, Height - pnlDefaultSection.Top - pnlDefaultSection.Height - 2)

            ' Anchoring on all four sides keeps the switcher sized with the control after the
            ' first layout.
            moResultsSwitcher.Anchor = CType((AnchorStyles.Top Or AnchorStyles.Bottom Or AnchorStyles.Left Or AnchorStyles.Right), AnchorStyles)

            Visible = True
        End If

        ' Runs on every call so that button states reflect the current focus even when the control
        ' was already visible.
        EnableControls()
    End Sub

    Friend Overrides Sub Initialize(ByVal ribbon As RibbonControl)
        ' Builds the ribbon buttons and popup menus at run time and binds them to the ribbon's bar
        ' manager. It must run once before Show, UpdateLanguage or any menu is used, and it also
        ' creates SectionTemplate.
        Dim pageGroups As RibbonPageGroupItemLinkCollection = ribbon.Pages(0).Groups("sectionsPageGroup").ItemLinks

        ' Create the Add Sections drop down menu.
        Me.mnuSectionsAdd = New PopupMenu
        Me.mnuSectionsAddNew = New BarButtonItem
        Me.mnuSectionsAddFromTemplate = New BarButtonItem
        mnuSectionsAdd.Manager = ribbon.Manager
        mnuSectionsAdd.AddItem(Me.mnuSectionsAddNew)
        mnuSectionsAdd.AddItem(Me.mnuSectionsAddFromTemplate)

        ' Initialize the Sections menu items
        Me.tbbSectionsAdd = New BarButtonItem
        ' A split button: clicking its body runs tbbSectionsAdd_ItemClick, and its arrow opens the
        ' add menu.
        With tbbSectionsAdd
            .ButtonStyle = BarButtonStyle.DropDown
            .DropDownControl = mnuSectionsAdd
            .LargeGlyph = My.Resources.Resources.pr
            .RibbonStyle = RibbonItemStyles.Large
            ribbon.Items.Add(tbbSectionsAdd)
            pageGroups.Add(tbbSectionsAdd)
        End With

        ' Create the Copy Sections drop down menu.
        Me.mnuSectionsCopy = New PopupMenu
        Me.mnuSectionsCopyToTemplate = New BarButtonItem
        Me.mnuSectionsCopyToPPF = New BarButtonItem
        Me.mnuSectionsCopyToProject = New BarButtonItem
        mnuSectionsCopy.Manager = ribbon.Manager
        mnuSectionsCopy.AddItem(Me.mnuSectionsCopyToTemplate)
        mnuSectionsCopy.AddItem(mnuSectionsCopyToPPF)
        mnuSectionsCopy.AddItem(mnuSectionsCopyToProject)

        ' Initialize the Sections menu items
        Me.tbbSectionsCopy = New BarButtonItem
        With Me.tbbSectionsCopy
            ' ActAsDropDown makes the whole copy button open its menu, since the button has no
            ' click action of its own.
            .ActAsDropDown = True
            .ButtonStyle = BarButtonStyle.DropDown
            .DropDownControl = Me.mnuSectionsCopy
            .LargeGlyph = My.Resources.Resources.qp
            .RibbonStyle = RibbonItemStyles.Large
            ribbon.Items.Add(tbbSectionsCopy)
            pageGroups.Add(tbbSectionsCopy)
        End With


        ' Initialize the menu items on the section map
        With Me.mnuMap
            ' Map and grid menus share the ribbon's manager so their items render and route clicks
            ' like the ribbon items.
            .Manager = ribbon.Manager
            mnuMapAddSection.RibbonStyle = RibbonItemStyles.SmallWithText
            mnuMapRemoveSection.RibbonStyle = RibbonItemStyles.SmallWithText
            mnuMap.AddItem(mnuMapAddSection)
            mnuMap.AddItem(mnuMapExportSection)
            mnuMap.AddItem(mnuMapRemoveSection)
            mnuMap.AddItem(mnuMapSetStart)
            mnuMap.AddItem(mnuMapSetStop)
        End With

        ' Initialize the menu items on the section grid
        With mnuGrid
            .Manager = ribbon.Manager

            mnuGrid.AddItem(mnuGridAddSection)
            mnuGrid.AddItem(mnuGridExportSection)
            mnuGrid.AddItem(mnuGridExportSections)
            mnuGrid.AddItem(mnuGridRemoveSection)
            mnuGrid.AddItem(mnuGridRemoveSections)
        End With

        ' Initialize cboSectionType with combobox that shows the section types to which it can be changed.
        cboSectionType.Items.Clear()
        ' Only Generic and Ignore are offered, so the grid can switch a section between these two
        ' types only.
        cboSectionType.Items.Add(New ListItem(Of eSectionType)(SectionType.ToString(eSectionType.Generic), eSectionType.Generic))
        cboSectionType.Items.Add(New ListItem(Of eSectionType)(SectionType.ToString(eSectionType.Ignore), eSectionType.Ignore))

        ' Initialize cboStartIndex and cboStopIndex
        With cboStartIndex
            ' Both editors accept numbers only, display them with the mask and refuse null input,
            ' so a distance or coordinate cell cannot be emptied.
            .Mask.MaskType = MaskType.Numeric
            .Mask.UseMaskAsDisplayFormat = True
            .AllowNullInput = DefaultBoolean.False
        End With
        ' The spin handlers stop accidental wheel or arrow changes to the values.
        AddHandler cboStartIndex.Spin, AddressOf txtDistance_Spin

        With cboStopIndex
            .AllowNullInput = DefaultBoolean.False
            .Mask.MaskType = MaskType.Numeric
            .Mask.UseMaskAsDisplayFormat = True
        End With
        AddHandler cboStopIndex.Spin, AddressOf txtPosition_Spin

        ' Created here, so ClearData, the add menu and copy-to-template all depend on Initialize
        ' having run.
        SectionTemplate = New SectionCollection
    End Sub

    Private Sub InitDefaultSection()
        ' Rebuilds the default-section list: the whole-file entry first, then each Generic section
        ' by name, then the file's stored default is selected. EventsCanFire is cleared so the
        ' list's change handler neither writes nor saves during the refill.
        EventsCanFire = False
        ddDefaultSection.Clear()

        If moFile IsNot Nothing Then
            ' Section(s)
            ddDefaultSection.AddItem(My.Resources.Strings.Full, moFile.Sections.TotalSectionKey)
            For Each sect As Section In moFile.Sections
                If sect.Type.GetValue = eSectionType.Generic Then
                    ddDefaultSection.AddItem(sect.Name, sect.Key)
                End If
            Next
            ddDefaultSection.SetCurrentItem(moFile.DefaultSectionKey.GetValue)
        End If

        EventsCanFire = True
    End Sub

    Friend Overrides Sub ClearData()
        ' Releases the table and drops the file and editor references, and empties the template.
        ' After this, moFile stays Nothing until UpdateData runs.
        If Switcher IsNot Nothing Then
            Switcher.Clear()
        End If

        If dtbSections IsNot Nothing Then
            dtbSections.Clear()
            dtbSections.Dispose()
            dtbSections = Nothing
        End If

        grdSections.DataSource = Nothing
        SectionTemplate.Clear()

        moEditor = Nothing
        moFile = Nothing
    End Sub

    Friend Overrides Sub UpdateData()
        Dim foMask As String
        ' Reloads from the project: resolves the editor's file, picks the distance unit, and then
        ' either empties the views or refreshes and refills them. The map and chart are redrawn
        ' here only when visible; otherwise Show draws them.
        moEditor = Common.Application.Project.Editor

        ' An empty file key means no file is being edited.
        If moEditor.FileKey.Length = 0 Then
            moFile = Nothing
        Else
            moFile = Common.Application.Project.Files(moEditor.FileKey.GetValue)
        End If

        If Common.Application.Project.UsingMetric.GetValue Then
            meDistanceUnit = eUnit.Meters
        Else
            meDistanceUnit = eUnit.Feet
        End If

        If moFile Is Nothing Then
            If Switcher IsNot Nothing Then
                Switcher.Clear()
            End If
            If dtbSections IsNot Nothing Then
                dtbSections.Clear()
            End If
            grdSections.DataSource = Nothing
        Else
            If Visible Then
                DrawMap()
                EditorCharts.DrawSectionsChart(moFile, moResultsSwitcher.ResultsChart.GetDataRegion)
            End If

            ' I may need to know the distance format, so set the column's value so it can be used throughout the category.
            If Common.Application.Project.UsingMileposts.GetValue Then
                ' Mileposts and miles or kilometers get the combined mask, feet the five-digit
                ' mask and meters the four-digit mask from resources.
                foMask = My.Resources.FourDigitOneDecimalMask & "\" & My.Resources.OneDigitTwoDecimalMask
            Else
                Select Case moFile.Distance.Unit.ID
                    Case eUnit.Feet
                        foMask = My.Resources.FiveDigitOneDecimalMask
                    Case eUnit.Meters
                        foMask = My.Resources.FourDigitOneDecimalMask
                    Case eUnit.Miles,
                         eUnit.Kilometers
                        foMask = My.Resources.FourDigitOneDecimalMask & "\" & My.Resources.OneDigitTwoDecimalMask
                End Select
            End If
            cboStartIndex.Mask.EditMask = foMask

            ' The coordinate editor always gets the combined mask, whatever the unit.
            foMask = My.Resources.FourDigitOneDecimalMask & "\" & My.Resources.OneDigitTwoDecimalMask
            cboStopIndex.Mask.EditMask = foMask

            ' Replaces the grid contents with a fresh table built from the file.
            LoadSections()

        End If

        ' The list is rebuilt even without a file, which leaves it empty.
        InitDefaultSection()

        If Visible Then
            EnableControls()
        End If

    End Sub

    Friend Overrides Sub UpdateLanguage()

        ' Reapplies every caption from resources after a language change, then refits the columns
        ' because header text widths may change.
        tbbSectionsAdd.Caption = My.Resources.Strings.SectionsAdd
        mnuSectionsAddNew.Caption = My.Resources.Strings.SectionsAddNew
        mnuSectionsAddFromTemplate.Caption = My.Resources.Strings.SectionsAddTemplate

        tbbSectionsCopy.Caption = My.Resources.Strings.SectionsCopy
        mnuSectionsCopyToTemplate.Caption = My.Resources.Strings.SectionsCopyToTemplate
        mnuSectionsCopyToPPF.Caption = My.Resources.Strings.SectionsCopyToPPF
        mnuSectionsCopyToProject.Caption = My.Resources.Strings.SectionsCopyToProject

        mnuGridAddSection.Caption = My.Resources.Strings.AddSection
        mnuGridExportSection.Caption = My.Resources.Strings.ExportSection
        mnuGridExportSections.Caption = My.Resources.Strings.ExportSections
        mnuGridRemoveSection.Caption = My.Resources.Strings.RemoveSection
        mnuGridRemoveSections.Caption = My.Resources.Strings.RemoveSections
        mnuGridToClipboard.Caption = My.Resources.Strings.GridCopyToClipboard
        mnuGridToClipboardNoHeaders.Caption = My.Resources.Strings.GridCopyToClipboardNoHeaders

        mnuMapAddSection.Caption = My.Resources.Strings.AddSection
        mnuMapExportSection.Caption = My.Resources.Strings.ExportSection
        mnuMapRemoveSection.Caption = My.Resources.Strings.RemoveSection
        mnuMapSetStart.Caption = My.Resources.Strings.ProjectSetLimitStart
        mnuMapSetStop.Caption = My.Resources.Strings.ProjectSetLimitStop

        lblDefaultSection.Text = My.Resources.Strings.DefaultSection
        ' The list's accessible name mirrors the label text.
        ddDefaultSection.AccessibilityObject.Name = lblDefaultSection.Text

        If Switcher IsNot Nothing Then
            Switcher.UpdateStrings()
        End If
        gvSections.BestFitColumns()

    End Sub

    Private Sub DrawMap()
        ' Draws in layer order: the route, the whole-file section, the Generic and then the Ignore
        ' sections, start and stop markers, events if enabled, and the legend. Without a file or a
        ' route, only the clear step happens.
        Switcher.ResultsMap.ClearOverlays()

        If moFile IsNot Nothing AndAlso moFile.HasRoute Then
            MapUtils.DrawFileRoute(moFile.RouteCoordinateX.GetValues, moFile.RouteCoordinateY.GetValues)
            MapUtils.DrawSection(moFile.Sections.TotalSection)
            DrawSectionsOnMap(eSectionType.Generic)
            DrawSectionsOnMap(eSectionType.Ignore)
            MapUtils.DrawStartStop(Switcher.ResultsMap, moFile, False)
            If Common.Application.Project.ShowEvents.GetValue Then
                MapUtils.DrawEvents(Switcher.ResultsMap, moFile, False)
            End If
            DrawMapLegend()
        End If
    End Sub

    Private Sub DrawSectionsOnMap(ByVal sectType As eSectionType)
        ' Draws one polyline for each section of the given type that has a route. Ignore lines get
        ' ZIndex 3 against 2 for Generic ones, so they are drawn above Generic lines where they
        ' overlap.
        Dim lineData As Telerik.Windows.Controls.Map.PolylineData
        Dim lineFill As New Telerik.Windows.Controls.Map.MapShapeFill With {.StrokeThickness = 6}
        Dim zIndex As Integer

        ' Change the line properties to match the section's type.
        Select Case sectType
            Case eSectionType.Generic
                lineFill.Stroke = Windows.Media.Brushes.LightSkyBlue
                zIndex = 2
            Case eSectionType.Ignore
                lineFill.Stroke = Windows.Media.Brushes.DarkOrange
                zIndex = 3
        End Select

        ' Create the proper extended data so the sections can be identified on the map.
        Dim extProps As New Telerik.Windows.Controls.Map.ExtendedPropertySet
        ' Every polyline carries its section key and an IsSection flag through this property set,
        ' so the shape can be matched back to its section.
        extProps.RegisterProperty("SectionKey", "Shape Section's Key", GetType(String), String.Empty)
        extProps.RegisterProperty("IsSection", "IsSection", GetType(Boolean), False)

        For Each sect As Section In From s In moFile.Sections Where s.Type.GetValue = sectType AndAlso s.Route IsNot Nothing
            ' Get the section on the road
            lineData = MapUtils.CreatePolyline(sect.Route)
            Dim extData As New Telerik.Windows.Controls.Map.ExtendedData(extProps)
            extData.SetValue("SectionKey", sect.Key)
            extData.SetValue("IsSection", True)
            lineData.ExtendedData = extData
            ' All lines drawn in one call share a single fill object.
            lineData.ShapeFill = lineFill
            lineData.ZIndex = zIndex
            Switcher.ResultsMap.AddShape(lineData)
        Next
    End Sub

    Private Sub DrawMapLegend()
        ' The whole-file entry always comes first, followed by one entry for each section type
        ' that has at least one section.
        Dim values As New List(Of Tuple(Of Drawing.Color, String))

        ' Create each section's legend
        values.Add(New Tuple(Of Drawing.Color, String)(Drawing.Color.White, moFile.Sections.TotalSection.Name))
        If moFile.Sections.Any(Function(e) e.Type.GetValue = eSectionType.Generic) Then
            values.Add(New Tuple(Of Drawing.Color, String)(Drawing.Color.LightSkyBlue, SectionType.ToString(eSectionType.Generic)))
        End If
        If moFile.Sections.Any(Function(e) e.Type.GetValue = eSectionType.Ignore) Then
            values.Add(New Tuple(Of Drawing.Color, String)(Drawing.Color.SandyBrown, SectionType.ToString(eSectionType.Ignore)))
        End If

        If values.Count = 0 Then
            Switcher.ResultsMap.Legend = Nothing
        Else
            Switcher.ResultsMap.Legend = Utils.CreateLegend(values.AsReadOnly)
        End If

    End Sub

    Private Sub LoadSections()
        ' Replaces the grid's data source with a new table from the file and reapplies the column
        ' settings by index. Column 0 holds the hidden key, column 1 sorts ascending so rows
        ' follow the start position, and column 3 is read-only.
        dtbSections = Reports.Sections.CreateSectionsTable(moFile, False)
        grdSections.DataSource = dtbSections

        gvSections.Columns(0).Visible = False
        gvSections.Columns(8).ColumnEdit = cboSectionType
        gvSections.Columns(1).ColumnEdit = cboStartIndex
        gvSections.Columns(1).SortOrder = ColumnSortOrder.Ascending
        gvSections.Columns(2).ColumnEdit = cboStartIndex
        gvSections.Columns(4).ColumnEdit = cboStopIndex
        gvSections.Columns(5).ColumnEdit = cboStopIndex
        gvSections.Columns(6).ColumnEdit = cboStopIndex
        gvSections.Columns(7).ColumnEdit = cboStopIndex
        gvSections.Columns(3).OptionsColumn.ReadOnly = True

        grdSections.UpdateColumnFormats()
        gvSections.BestFitColumns()
    End Sub

    Private Sub SetStartDistance(ByVal foSection As Section,
                                 ByVal distance As Double,
                                 ByVal rowNum As Integer)
        ' Snaps a section start to the index FindNearestIndex returns on the active scale, which
        ' is mileposts when enabled and distance otherwise. It then logs history and rewrites the
        ' row's start, length and start coordinates. For example, on a scale of 0, 10, 20 and so
        ' on, an entry of 123 lands on the index holding 120, and 120 is shown.
        EventsCanFire = False
        Dim value As Double
        If Common.Application.Project.UsingMileposts.GetValue Then
            foSection.StartIndex = moFile.Mileposts.FindNearestIndex(distance)
            value = moFile.Mileposts.GetValue(foSection.StartIndex)
        Else
            foSection.StartIndex = moFile.Distance.FindNearestIndex(distance)
            value = moFile.Distance.GetValue(foSection.StartIndex)
        End If
        moFile.AddHistoryItem(My.Resources.Strings.StartDistanceOf & " '" & foSection.Name _
                                               & My.Resources.Strings.HistoryChangedTo & _
                                              value.ToString(Globalization.CultureInfo.CurrentCulture) _
                                               & "' at " & Common.Application.Project.LocationText)
        ' Column 1 receives the snapped value, not the typed one.
        gvSections.SetRowCellValue(rowNum, gvSections.Columns(1), value)

        ' The length is recomputed in the display unit from both indexes, so it stays consistent
        ' even when the start came from mileposts.
        value = moFile.Distance.GetValue(foSection.StopIndex, meDistanceUnit) -
                moFile.Distance.GetValue(foSection.StartIndex, meDistanceUnit)
        gvSections.SetRowCellValue(rowNum, gvSections.Columns(3), value)

        Dim latLonPair As Windows.Point = moFile.CoordinateOnRoute(foSection.StartIndex)
        ' The coordinates are replaced only when the route point at the new index is non-zero;
        ' otherwise the existing coordinates stay.
        If latLonPair.IsNotZero Then
            foSection.StartLatitude = Convert.ToSingle(latLonPair.Y)
            foSection.StartLongitude = Convert.ToSingle(latLonPair.X)
            gvSections.SetRowCellValue(rowNum, gvSections.Columns(4), foSection.StartLatitude)
            gvSections.SetRowCellValue(rowNum, gvSections.Columns(5), foSection.StartLongitude)
        End If

        foSection.CreatePath(moFile)
        ' The row is committed and the file's section collection re-sorted because the start,
        ' which the grid orders by, has moved.
        gvSections.UpdateCurrentRow()

        moFile.Sections.Sort()
        EventsCanFire = True
    End Sub

    Private Sub SetStopDistance(ByVal foSection As Section,
                                ByVal distance As Double,
                                ByVal rowNum As Integer)
        ' Mirrors SetStartDistance for the stop end: it snaps the index, logs history, and
        ' rewrites the stop cell, the length and the stop coordinates.
        EventsCanFire = False
        Dim value As Double
        If Common.Application.Project.UsingMileposts.GetValue Then
            foSection.StopIndex = moFile.Mileposts.FindNearestIndex(distance)
            value = moFile.Mileposts.GetValue(foSection.StopIndex)
        Else
            foSection.StopIndex = moFile.Distance.FindNearestIndex(distance)
            value = moFile.Distance.GetValue(foSection.StopIndex)
        End If
        moFile.AddHistoryItem(My.Resources.Strings.StopDistanceOf & " '" & foSection.Name _
                                               & My.Resources.Strings.HistoryChangedTo & _
                                              value.ToString(Globalization.CultureInfo.CurrentCulture) _
                                               & "' at " & Common.Application.Project.LocationText)
        ' Column 2 receives the snapped stop value.
        gvSections.SetRowCellValue(rowNum, gvSections.Columns(2), value)
        value = moFile.Distance.GetValue(foSection.StopIndex, meDistanceUnit) -
                moFile.Distance.GetValue(foSection.StartIndex, meDistanceUnit)
        gvSections.SetRowCellValue(rowNum, gvSections.Columns(3), value)

        Dim latLonPair As Windows.Point = moFile.CoordinateOnRoute(foSection.StopIndex)
        If latLonPair.IsNotZero Then
            foSection.StopLatitude = Convert.ToSingle(latLonPair.Y)
            foSection.StopLongitude = Convert.ToSingle(latLonPair.X)
            gvSections.SetRowCellValue(rowNum, gvSections.Columns(6), foSection.StopLatitude)
            gvSections.SetRowCellValue(rowNum, gvSections.Columns(7), foSection.StopLongitude)
        End If

        foSection.CreatePath(moFile)
        EventsCanFire = True
    End Sub

    Private Shared Sub WriteKML(ByVal currentProject As Common.Project, ByVal stream As IO.Stream)
        ' Shared callback for the KML and KMZ exports. It writes the editor's current file looked
        ' up from the given project rather than moFile. Styles come first, then a folder holding
        ' start and stop, the route, the whole-file section, the Generic and Ignore sections, and
        ' the events.
        Dim profileFile As Profiles.File = currentProject.Files(currentProject.Editor.FileKey.GetValue)

        Using writer As XmlWriter = KML.CreateXmlWriter(stream)
            writer.WriteStartElement(My.Resources.kmlDocument)
            writer.WriteElementString(My.Resources.kmlName, currentProject.Title & " - " & My.Resources.Strings.Editor & " - " & My.Resources.Strings.Sections)
            writer.WriteElementString(My.Resources.kmlOpen, My.Resources.kmlTrue)

            ' The style names written here are the ones passed to WriteSection below, so the two
            ' must match.
            KML.WriteStyle(writer, "Gainsboro", Drawing.Color.Gainsboro, 6)
            KML.WriteStyle(writer, "Generic", Drawing.Color.LightSkyBlue, 6)
            KML.WriteStyle(writer, "Ignore", Drawing.Color.SandyBrown, 6)
            KML.WriteStyle(writer, "Background", Common.Application.Options.CurrentChartTemplate.BackgroundColor, 6)

            writer.WriteStartElement(My.Resources.kmlFolder)
            writer.WriteElementString(My.Resources.kmlName, profileFile.Name)
            KML.WriteFileStartStop(writer, profileFile)
            KML.WriteRoute(writer, profileFile)
            KML.WriteSection(writer, profileFile.Sections.TotalSection, "Background")
            ' Output the sections
            For Each genericSection As Section In From sect In profileFile.Sections Where sect.Type.GetValue = eSectionType.Generic
                KML.WriteSection(writer, genericSection, "Generic")
            Next
            For Each ignoreSection As Section In From sect In profileFile.Sections Where sect.Type.GetValue = eSectionType.Ignore
                KML.WriteSection(writer, ignoreSection, "Ignore")
            Next
            KML.WriteEvents(writer, profileFile)
            writer.WriteEndElement() ' </Folder>
            writer.WriteEndElement() ' </Document>
            writer.WriteEndElement() ' </kml>
        End Using
    End Sub

    Private Sub SectionChanged()
        ' Common ending for every edit: save the file, then redraw the map and chart from it.
        Common.Application.Project.SaveUpdatedFile(moFile)
        DrawMap()
        EditorCharts.DrawSectionsChart(moFile, moResultsSwitcher.ResultsChart.GetDataRegion)
    End Sub

    Private Sub AddSectionNew()
        ' Prompts for a name and appends a section spanning the whole file, adding its row
        ' directly to the table instead of reloading. Cancel or an empty name does nothing.
        Utils.AddDebugTrace(Name, "AddSectionNew")

        Dim sectionName As String = InputBox(My.Resources.Strings.NewSectionName, My.Resources.Strings.ZaldaTix)
        If sectionName.Length > 0 Then ' Not pressing the cancel button with no text entered?
            moFile.AddHistoryItem(My.Resources.Strings.AddedSection & sectionName & My.Resources.Strings.HistoryItem.PeriodString)
            ' The row is created first, filled from the new section, and added to the table only
            ' after every cell is set.
            Dim odRow As DataRow = dtbSections.NewRow
            Dim newSection As Section = moFile.Sections.Add(sectionName)
            newSection.StartIndex = moFile.Sections.TotalSection.StartIndex
            newSection.StopIndex = moFile.Sections.TotalSection.StopIndex
            odRow.Item(0) = newSection.Key
            If Common.Application.Project.UsingMileposts.GetValue Then
                odRow.Item(1) = moFile.Mileposts.ToString(newSection.StartIndex)
                odRow.Item(2) = moFile.Mileposts.ToString(newSection.StopIndex)
            Else
                odRow.Item(1) = moFile.Distance.ToString(newSection.StartIndex)
                odRow.Item(2) = moFile.Distance.ToString(newSection.StopIndex)
            End If
            ' The length is the stop distance minus the start distance in the display unit, the
            ' same as in the map add path.
            odRow.Item(3) = moFile.Distance.GetValue(newSection.StopIndex, meDistanceUnit) -
                            moFile.Distance.GetValue(newSection.StartIndex, meDistanceUnit)
            odRow.Item(8) = New ListItem(Of eSectionType)(newSection.Type.ToString, newSection.Type.GetValue)
            odRow.Item(9) = newSection.Name
            dtbSections.Rows.Add(odRow)
            gvSections.BestFitColumns()
            ' The default list is rebuilt before the save and redraw, so the new name can be
            ' chosen straight away.
            InitDefaultSection()
            SectionChanged()
        End If
    End Sub

    Private Sub RemoveSelections(ByVal keys As IEnumerable(Of String))
        ' Removes each key's section from the file and its row from the grid. The name is read
        ' before Remove because the key no longer resolves afterwards. Rows are located by key
        ' because handles shift as rows are deleted.
        Utils.AddDebugTrace(Name, "RemoveSelections")

        gvSections.BeginUpdate()
        Dim sectionName As String
        For Each sKey As String In keys
            sectionName = moFile.Sections(sKey).Name
            moFile.Sections.Remove(sKey)
            moFile.AddHistoryItem(My.Resources.Strings.RemovedSection & sectionName & My.Resources.Strings.Deleted)
            gvSections.DeleteRow(gvSections.LocateByValue(Common.TableColumns.eSectionsColumn.Key.ToString(), sKey))
        Next
        gvSections.EndUpdate()

        ' Saving and redrawing happen once, after all removals.
        SectionChanged()
        InitDefaultSection()
        EnableControls()
        ' Selects the row that now has focus, so a follow-up grid command has a selection to act
        ' on.
        If gvSections.FocusedRowHandle <> Integer.MinValue Then
            gvSections.SelectRow(gvSections.FocusedRowHandle)
        End If
    End Sub

    Private Sub ExportSelectionsToPPF(ByVal keys As IEnumerable(Of String))
        ' Asks for a folder, remembers it as the dialog path, and writes one file per key named
        ' from the file and section names. For example, file Run1 and section Bridge give
        ' Run1_Sect_Bridge.ppf in that folder. A cancelled dialog exports nothing.
        Utils.AddDebugTrace(Name, "ExportSelectionsToPPF")
        Dim folder As String = Nothing
        Dim filename As String
        Using dialog As New FolderBrowserDialog
            dialog.SelectedPath = Common.Application.DialogPath
            If dialog.ShowDialog() = Windows.Forms.DialogResult.OK Then
                folder = dialog.SelectedPath
                Common.Application.DialogPath = folder
            End If
        End Using

        If Not String.IsNullOrEmpty(folder) Then
            For Each key As String In keys
                filename = Path.Combine(folder, moFile.Name & "_Sect_" & moFile.Sections(key).Name & ".ppf")
                ' The warning appears only when an export returns false. OK continues with the
                ' next key and Cancel stops the remaining exports.
                If Not moFile.ExportSection(filename, key) AndAlso
                   UI.Win.Utils.ShowMessageBox(Me, My.Resources.Strings.ErrorExportSection, My.Resources.Strings.ZaldaTix,
                                               MessageBoxButtons.OKCancel, MessageBoxIcon.Warning) = Windows.Forms.DialogResult.Cancel Then
                    Return ' Quit if the user selects Cancel
                End If
            Next
        End If

    End Sub

    Private Sub ExportSelectionsToProject(ByVal keys As IEnumerable(Of String))
        ' Asks for a project file name and exports all the given sections in one call. An empty
        ' name means the save dialog was cancelled, and nothing is exported.
        Utils.AddDebugTrace(Name, "ExportSelectionsToProject")
        Dim filename As String = Utils.AskFileSaveName(ParentForm, My.Resources.NewProjectFilterKey,
                                                       My.Resources.NewProjectFilterValue, String.Empty)
        If Not String.IsNullOrEmpty(filename) AndAlso Not Common.Application.Project.ExportSectionsToProject(filename, moFile, keys) Then
            UI.Win.Utils.ShowMessageBox(Me, My.Resources.Strings.ErrorExportSection, My.Resources.Strings.ZaldaTix,
                                        MessageBoxButtons.OKCancel, MessageBoxIcon.Warning)
        End If
    End Sub


    Private Function SelectedRowKeys() As IEnumerable(Of String)
        ' Reads the key column of every selected row, in the order the grid returns them. With no
        ' selection the array has length zero, so callers loop over nothing. With rows 0 and 2
        ' selected, the result holds two keys.
        Dim keys(gvSections.SelectedRowsCount - 1) As String
        Dim rows() As Integer
        Dim column As GridColumn
        column = gvSections.Columns(Common.TableColumns.eSectionsColumn.Key.ToString)
        rows = gvSections.GetSelectedRows
        For i As Integer = 0 To gvSections.SelectedRowsCount - 1
            ' The invariant culture keeps the key text independent of the user's locale.
            keys(i) = Convert.ToString(gvSections.GetRowCellValue(rows(i), column),
                                       System.Globalization.CultureInfo.InvariantCulture)

        Next
        Return keys
    End Function

#End Region


End Class
End Namespace
