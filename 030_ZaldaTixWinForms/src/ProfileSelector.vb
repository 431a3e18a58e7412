' Shows the project's data files in a grid, one row per file or one row per profile, and lets the
' user tick rows into an externally supplied SelectedProfileCollection while editing each
' selection's basis flag, run number, section and wavelength filter. Rows live in moRecords, which
' is the grid's DataSource, and every grid handler reads moRecords directly by row handle, so list
' order and row order must agree. Per-row editors are created as repository items named after
' record keys and chosen in CustomRowCellEdit. Project and file events add, remove and refresh
' rows, and the Ready stack mutes CellValueChanged while LoadProfiles rebuilds everything.
Option Strict On

Imports LORDATIX
Imports DevExpress.XtraEditors.Repository
Imports DevExpress.XtraGrid.Columns
Imports ZaldaTix.Common
Imports ZaldaTix.Languages
Imports LORDATIX.Profiles
Imports LORDATIX.Units
''' <summary>
''' Selections, AvailableFilterTypes and CurrentProject must be set before LoadProfiles, because
''' AddFile and the Update methods read moSelections and the project's files without null checks.
''' </summary>
Friend NotInheritable Class ProfileSelector


    ''' <summary>
    ''' Raised for a row that was ticked but is not yet in moSelections; the caller is expected to
    ''' add the selection, since CellValueChanged reads moSelections(loRecord.Key) straight after
    ''' raising it.
    ''' </summary>
    Friend Event SelectionAdded(aoRecord As ProfileSelectorRecord)
    ''' <summary>
    ''' Raised after an existing selection's settings are written back, after a selection is
    ''' removed, and when a section cell is clicked.
    ''' </summary>
    Friend Event SelectionChanged()
    ''' <summary>
    ''' Raised only when the filter dialog actually changed a selection's filter inputs.
    ''' </summary>
    Friend Event SelectionFilterChanged()
    Private ReadOnly _ProfileSelectionComparer As ProfileSelectorRecordComparer

    ''' <summary>
    ''' When False, marking one row as basis clears Basis on every other record and IsReference on
    ''' their selections, so at most one reference remains.
    ''' </summary>
    Public Property AllowMultipleBasis As Boolean
    ''' <summary>
    ''' Shows the Apply250Filter check column when filters are requested but no wavelength filter
    ''' types are available.
    ''' </summary>
    Public Property AllowStandalone250Filter As Boolean

    Private miAvailableFilterTypes As eWavelengthFilterType()
    ''' <summary>
    ''' Stack behind Ready; the constructor pushes a base True that must never be popped.
    ''' </summary>
    Private ReadOnly moReady As New Stack(Of Boolean)
    Private ReadOnly moRecords As New List(Of ProfileSelectorRecord)
    Private moSelections As SelectedProfileCollection


    ''' <summary>
    ''' Nestable busy flag: setting False pushes False and setting True pops, so Ready reads True
    ''' only after every False has been matched by a True. Each Ready = True needs an earlier Ready
    ''' = False; an extra True pops the base entry and the next Peek throws on an empty stack.
    ''' </summary>
    Private Property Ready As Boolean
        Get
            Return moReady.Peek
        End Get
        Set(value As Boolean)
            If value Then
                moReady.Pop()
            Else
                moReady.Push(False)
            End If
        End Set
    End Property

#Region " Events - Project "

    ''' <summary>
    ''' Shared UI-thread path for files arriving through project events, refreshing and resizing the
    ''' grid after the row is added.
    ''' </summary>
    Private Sub AddFileFromEvent(aoFile As DataFile)
        AddFile(aoFile)
        gvProfiles.RefreshData()
        gvProfiles.BestFitColumns()
    End Sub


    Private Sub Project_DoneAddingFiles()

        ' Adds only files that have no record yet, so files already reported by FileAdded are not
        ' duplicated. The scan is files times records.
        For Each loFile In Workspace.Project.Files
            Dim lbNew As Boolean = True
            For Each loItem In moRecords
                If loItem.FileKey = loFile.Key.GetValue() Then
                    lbNew = False
                    Exit For
                End If
            Next

            If lbNew Then
                ' Project events may come from another thread, so grid work is marshalled with
                ' Invoke before any record or editor is touched.
                If InvokeRequired Then
                    Invoke(New Action(Of DataFile)(AddressOf AddFileFromEvent), loFile)
                Else
                    AddFileFromEvent(loFile)
                End If
            End If
        Next

        If InvokeRequired Then
            Invoke(Sub()
                       gvProfiles.BestFitColumns()
                   End Sub)
        Else
            gvProfiles.BestFitColumns()
        End If
    End Sub

    Private Sub Project_FileAdded(aoFile As DataFile)
        If InvokeRequired Then
            Invoke(New Action(Of DataFile)(AddressOf AddFileFromEvent), aoFile)
        Else
            AddFileFromEvent(aoFile)
        End If
    End Sub

    Private Sub Files_FileRemoved(asFileKey As String, asName As String)

        ' Walks backwards so RemoveAt does not shift the next candidate past the loop; with
        ' profile rows a file can own several records.
        For liIdx = moRecords.Count - 1 To 0 Step -1
            If moRecords(liIdx).FileKey = asFileKey Then
                moRecords.RemoveAt(liIdx)
            End If
        Next

        gvProfiles.RefreshData()
        gvProfiles.BestFitColumns()

    End Sub

    Private Sub Files_FileDataChanged(asFileKey As String)

        Dim leUnit As eUnit
        ' Intervals are shown in the project's current unit, e.g. millimetres when UsingMetric is
        ' True.
        If Workspace.Project.UsingMetric.GetValue() Then
            leUnit = eUnit.Millimeters
        Else
            leUnit = eUnit.Inches
        End If

        Dim lfInterval As Single = Workspace.Project.Files(asFileKey).SampleInterval.GetValue(leUnit)

        ' Intervals are only refreshed while the column is visible; BeginUpdate and EndUpdate
        ' batch the repaint for all rows of the file.
        If colInterval.Visible Then
            grdProfiles.BeginUpdate()
            For Each loItem In moRecords
                If loItem.FileKey = asFileKey Then
                    loItem.Interval = lfInterval
                End If
            Next
            grdProfiles.EndUpdate()
        End If


    End Sub

    Private Sub Files_SectionsChanged(asFileKey As String, asSectionKey As String)
        UpdateSections()
    End Sub


    Private Sub Files_SectionRemoved(asFileKey As String, asSectionKey As String, aiType As eSectionType)

        For Each loItem In moRecords
            ' The null-conditional makes records without a section compare as Nothing, which If
            ' treats as False, so only records on the removed section fall back to the file's
            ' total section.
            If loItem.Section?.Key = asSectionKey Then
                loItem.Section = CurrentProject.Files(loItem.FileKey).Sections.TotalSection
            End If
        Next

        ' Rebuilds the section combo boxes so the removed section is no longer offered.
        UpdateSections()

    End Sub

    Private Sub Files_ProfileTypeChanged(asFileKey As String, asProfileKey As String)

        UpdateAvailable()

    End Sub

    Private Sub InplaceEditor_EditValueChanged(sender As Object, e As EventArgs)
        ' PostEditor pushes the in-place editor's value into the record at once, so
        ' CellValueChanged runs on each click instead of when the cell loses focus.
        If Ready Then
            gvProfiles.PostEditor()

            ' A new section name can be wider than the old one, so the section column is refitted.
            If gvProfiles.FocusedColumn.Name = "colSection" Then
                gvProfiles.FocusedColumn.BestFit()
                Exit Sub
            End If
        End If
    End Sub

    Private Sub chkBasis_EditValueChanged(sender As Object, e As EventArgs) Handles chkBasis.EditValueChanged
        If Ready Then
            gvProfiles.PostEditor()
        End If
    End Sub

    Private Sub chk250Filter_EditValueChanged(sender As Object, e As EventArgs) Handles chk250Filter.EditValueChanged
        If Ready Then
            gvProfiles.PostEditor()
        End If
    End Sub

    Private Sub grdProfiles_MouseClick(sender As Object, e As MouseEventArgs) Handles grdProfiles.MouseClick
        ' Converts the click point to a grid cell to find which column and row were hit.
        Dim loHitInfo As DevExpress.XtraGrid.Views.Grid.ViewInfo.GridHitInfo = gvProfiles.CalcHitInfo(New Point(e.X, e.Y))
        If loHitInfo.InRowCell Then
            ' Selected rows already open the filter dialog through the hyperlink editor's
            ' OpenLink.
            If loHitInfo.Column.Name = "colFilter" Then
                If moSelections.Contains(moRecords(loHitInfo.RowHandle).Key) Then
                    'Skip handler to avoid double-showing the popup.
                    Exit Sub
                End If
            End If

            If loHitInfo.Column.Name = "colSection" Then
                RaiseEvent SelectionChanged()
            End If
        End If

    End Sub

    Private Sub grdProfilesView_CellMerge(sender As Object, e As DevExpress.XtraGrid.Views.Grid.CellMergeEventArgs) Handles gvProfiles.CellMerge
        ' Filter, section and interval cells of adjacent rows merge when the rows belong to the
        ' same file, matching the per-file spreading of section and filter done elsewhere.
        If e.Column.Name = "colFilter" Or e.Column.Name = "colSection" Or e.Column.Name = "colInterval" Then
            e.Merge = moRecords(e.RowHandle1).FileKey = moRecords(e.RowHandle2).FileKey
            e.Handled = True
        End If
    End Sub

    Private Sub grdProfilesView_CellValueChanged(sender As Object, e As DevExpress.XtraGrid.Views.Base.CellValueChangedEventArgs) Handles gvProfiles.CellValueChanged
        ' Muted while Ready is False so the rebuild in LoadProfiles does not write back into
        ' moSelections.
        If Ready Then
            Dim loRecord As ProfileSelectorRecord = moRecords(e.RowHandle)
            Dim lsKey As String = loRecord.Key
            ' Three cases: ticked and already selected means edited settings; ticked but not
            ' selected means newly added; unticked means removal.
            If loRecord.ProfileSelected Then
                If moSelections.Contains(loRecord.Key) Then
                    ' A basis row clears its run text, so its run number parses to 0 below.
                    If loRecord.Basis Then
                        loRecord.Run = ""
                        If Not AllowMultipleBasis Then
                            For Each loOtherWfo In moRecords
                                If loOtherWfo.Key <> loRecord.Key Then
                                    loOtherWfo.Basis = False
                                    If moSelections.Contains(loOtherWfo.Key) Then
                                        moSelections(loOtherWfo.Key).IsReference.SetValue(False)
                                    End If
                                End If
                            Next
                        End If
                    End If
                    moSelections(loRecord.Key).IsReference.SetValue(loRecord.Basis)

                    Dim liRunNumber As Integer
                    ' Run text that is empty or not an integer stores 0, e.g. "3" stores 3 and ""
                    ' or "x" stores 0.
                    If Integer.TryParse(loRecord.Run, liRunNumber) Then
                        moSelections(loRecord.Key).RunNumber.SetValue(liRunNumber)
                    Else
                        moSelections(loRecord.Key).RunNumber.SetValue(0)
                    End If

                    moSelections(loRecord.Key).SectionKey.SetValue(loRecord.Section.Key)
                    moSelections(loRecord.Key).WavelengthFilterInputs.Apply250Filter.SetValue(loRecord.Apply250Filter)

                    ' All selections of one file share a section, so the edited row's section key
                    ' is copied to its siblings.
                    For Each loSelection In moSelections
                        If loSelection.FileKey.GetValue = moSelections(loRecord.Key).FileKey.GetValue() Then
                            loSelection.SectionKey.SetValue(moSelections(loRecord.Key).SectionKey.GetValue())
                        End If
                    Next

                    ' Re-expands the selection against the project's files so every record of the
                    ' file shows the same section object.
                    For Each loOtherWfo In moRecords
                        If loOtherWfo.FileKey = moSelections(lsKey).FileKey.GetValue Then
                            loOtherWfo.Section = moSelections(lsKey).Expand(Workspace.Project.Files.AsReadOnlyDictionary).Section
                        End If
                    Next

                    gvProfiles.RefreshData()
                    RaiseEvent SelectionChanged()
                Else
                    'Newly added
                    RaiseEvent SelectionAdded(loRecord)
                    ' Section and 250 filter values come from the selection the SelectionAdded
                    ' handler created, then the editors are rebuilt so the new row gets its
                    ' section combo and filter link.
                    loRecord.Section = moSelections(loRecord.Key).Expand(Workspace.Project.Files.AsReadOnlyDictionary()).Section
                    loRecord.Apply250Filter = moSelections(loRecord.Key).WavelengthFilterInputs.Apply250Filter.GetValue
                    UpdateFilters()
                    UpdateSections()
                End If
            Else
                ' Removal is raised before the record's Basis and Run are cleared, and the editors
                ' are rebuilt so this row loses its section combo and filter link.
                moSelections.Remove(loRecord.Key)
                RaiseEvent SelectionChanged()
                loRecord.Basis = False
                loRecord.Run = ""
                UpdateFilters()
                UpdateSections()
            End If
        End If

    End Sub

    Private Sub grdProfilesView_CustomRowCellEdit(sender As System.Object, e As DevExpress.XtraGrid.Views.Grid.CustomRowCellEditEventArgs) Handles gvProfiles.CustomRowCellEdit
        ' Integer.MinValue is the grid's invalid row handle, which has no entry in moRecords.
        If e.RowHandle = Integer.MinValue Then
            Exit Sub
        End If

        If e.Column.Name = "colFile" Then
            e.RepositoryItem = grdProfiles.RepositoryItems("file-" & moRecords(e.RowHandle).FileKey)
            Exit Sub
        End If

        If e.Column.Name = "colProfile" Then
            e.RepositoryItem = grdProfiles.RepositoryItems($"profile-{moRecords(e.RowHandle).FileKey}-{moRecords(e.RowHandle).ProfileKey}")
            Exit Sub
        End If

        If e.Column.Name = "colFilter" Then
            e.RepositoryItem = grdProfiles.RepositoryItems("filter-" & moRecords(e.RowHandle).Key)
            Exit Sub
        End If

        If e.Column.Name = "colSection" Then
            e.RepositoryItem = grdProfiles.RepositoryItems("section-" & moRecords(e.RowHandle).Key)
            Exit Sub
        End If
    End Sub

    Private Sub grdProfilesView_RowCellStyle(sender As Object, e As DevExpress.XtraGrid.Views.Grid.RowCellStyleEventArgs) Handles gvProfiles.RowCellStyle
        If e.RowHandle = Integer.MinValue Then
            Exit Sub
        End If

        ' Blue filter text marks the filter cell of a selected row as a link.
        If e.Column.Name = "colFilter" Then
            If moRecords(e.RowHandle).ProfileSelected Then
                e.Appearance.ForeColor = Color.Blue
            End If
        End If

        ' Unselected rows grey out every column except the File and Profile check columns.
        If Not moRecords(e.RowHandle).ProfileSelected Then
            If e.Column.Name <> "colFile" And e.Column.Name <> "colProfile" Then
                e.Appearance.BackColor = grdProfiles.ReadOnlyColor
            End If
        End If
    End Sub

    Private Sub grdProfilesView_ShowingEditor(sender As Object, e As ComponentModel.CancelEventArgs) Handles gvProfiles.ShowingEditor
        ' Unselected rows may only edit the check columns that select them; any other editor is
        ' cancelled.
        If Not moRecords(gvProfiles.FocusedRowHandle).ProfileSelected Then
            e.Cancel = gvProfiles.FocusedColumn.Name <> "colFile" And gvProfiles.FocusedColumn.Name <> "colProfile"
        End If
    End Sub

#End Region ' Events - Project

#Region " Methods "

    ''' <summary>
    ''' Filter types passed to the filter dialog; an empty or Nothing array hides the filter link
    ''' column in LoadProfiles.
    ''' </summary>
    Friend WriteOnly Property AvailableFilterTypes As eWavelengthFilterType()
        Set(value As eWavelengthFilterType())
            miAvailableFilterTypes = value
        End Set
    End Property

    ''' <summary>
    ''' The collection is shared, not copied: ticking rows adds and removes entries in it directly.
    ''' </summary>
    Friend WriteOnly Property Selections As SelectedProfileCollection
        Set(value As SelectedProfileCollection)
            moSelections = value
        End Set
    End Property

    Friend WriteOnly Property ShowInterval As Boolean
        Set(value As Boolean)
            colInterval.Visible = value
        End Set
    End Property

    ''' <summary>
    ''' VisibleIndex -1 hides the column; 2 places it third among visible columns.
    ''' </summary>
    Friend WriteOnly Property ShowAvailable As Boolean
        Set(value As Boolean)
            If value Then
                colAvailable.VisibleIndex = 2
            Else
                colAvailable.VisibleIndex = -1
            End If
        End Set
    End Property


    Friend Property CurrentProject As Project
        Get
            Return _CurrentProject
        End Get
        Set(value As Project)
            ' Assigning the same project again returns early, so handlers are never attached
            ' twice.
            If _CurrentProject Is value Then
                Exit Property
            End If

            ' Handlers are detached from the old project before attaching to the new one, so
            ' events from a replaced project no longer reach this grid.
            If _CurrentProject IsNot Nothing Then
                RemoveHandler _CurrentProject.DoneAddingFiles, AddressOf Project_DoneAddingFiles
                RemoveHandler _CurrentProject.FileAdded, AddressOf Project_FileAdded
                RemoveHandler _CurrentProject.Files.FileRemoved, AddressOf Files_FileRemoved
                RemoveHandler _CurrentProject.Files.SectionAdded, AddressOf Files_SectionsChanged
                RemoveHandler _CurrentProject.Files.SectionTypeChanged, AddressOf Files_SectionsChanged
                RemoveHandler _CurrentProject.Files.SectionRemoved, AddressOf Files_SectionRemoved
                RemoveHandler _CurrentProject.Files.SectionNameChanged, AddressOf Files_SectionsChanged
                RemoveHandler _CurrentProject.Files.FileDataChanged, AddressOf Files_FileDataChanged
                RemoveHandler _CurrentProject.Files.ProfileTypeChanged, AddressOf Files_ProfileTypeChanged
            End If

            _CurrentProject = value
            If _CurrentProject IsNot Nothing Then
                AddHandler _CurrentProject.DoneAddingFiles, AddressOf Project_DoneAddingFiles
                AddHandler _CurrentProject.FileAdded, AddressOf Project_FileAdded
                AddHandler _CurrentProject.Files.FileRemoved, AddressOf Files_FileRemoved
                AddHandler _CurrentProject.Files.SectionAdded, AddressOf Files_SectionsChanged
                AddHandler _CurrentProject.Files.SectionTypeChanged, AddressOf Files_SectionsChanged
                AddHandler _CurrentProject.Files.SectionRemoved, AddressOf Files_SectionRemoved
                AddHandler _CurrentProject.Files.SectionNameChanged, AddressOf Files_SectionsChanged
                AddHandler _CurrentProject.Files.FileDataChanged, AddressOf Files_FileDataChanged
                AddHandler _CurrentProject.Files.ProfileTypeChanged, AddressOf Files_ProfileTypeChanged
            End If
        End Set
    End Property
    Private _CurrentProject As Project

    Public Sub New()

        'This call is required by the designer.
        InitializeComponent()
        ' Kept in a field because AddFile sorts moRecords after every file.
        _ProfileSelectionComparer = New ProfileSelectorRecordComparer

        colInterval.OptionsColumn.AllowEdit = False
        colAvailable.OptionsColumn.AllowEdit = False

        ' Base entry of the Ready stack, so Ready reads True when idle.
        moReady.Push(True)

        ' The designer has no running project, so the runtime handler is attached only outside
        ' design mode.
        If Not DesignMode Then
            AddHandler chkBasis.EditValueChanged, AddressOf InplaceEditor_EditValueChanged
        End If

    End Sub

    ''' <summary>
    ''' Builds one record per profile when the Profile column is visible, otherwise one record per
    ''' file, copying any existing selection's basis, section and 250 filter into it, and registers
    ''' a check editor for the row. Without profile rows, Run is filled only for non-reference
    ''' selections.
    ''' </summary>
    Private Sub AddFile(aoFile As DataFile)
        Dim leUnit As eUnit
        If Workspace.Project.UsingMetric.GetValue() Then
            leUnit = eUnit.Millimeters
        Else
            leUnit = eUnit.Inches
        End If

        If colProfile.Visible Then

            'Add a row for each profile.
            For Each loProfile In aoFile.Profiles
                Dim loRecord As New ProfileSelectorRecord

                loRecord.FileKey = aoFile.Key.GetValue
                loRecord.FileName = aoFile.Name
                loRecord.Interval = aoFile.SampleInterval.GetValue(leUnit)
                loRecord.ProfileName = loProfile.Name.GetValue
                loRecord.ProfileKey = loProfile.Key
                ' A profile row counts as selected when moSelections holds this file and profile
                ' pair.
                loRecord.ProfileSelected = moSelections.Contains(aoFile.Key.GetValue, loProfile.Key)

                If loRecord.ProfileSelected Then
                    loRecord.Section = aoFile.Sections(moSelections(loRecord.Key).SectionKey.GetValue)
                    loRecord.Basis = moSelections(loRecord.Key).IsReference.GetValue
                    loRecord.Apply250Filter = moSelections(loRecord.Key).WavelengthFilterInputs.Apply250Filter.GetValue
                End If
                moRecords.Add(loRecord)

                Dim loInplaceBasis As New DevExpress.XtraEditors.Repository.RepositoryItemCheckEdit
                loInplaceBasis.GlyphAlignment = DevExpress.Utils.HorzAlignment.Near
                loInplaceBasis.Name = "profile-" & aoFile.Key.GetValue() & "-" & loProfile.Key
                loInplaceBasis.Caption = loProfile.Name.GetValue
                ' The Tag marks the editor as created here, so LoadProfiles can remove it on the
                ' next rebuild.
                loInplaceBasis.Tag = "profile"

                AddHandler loInplaceBasis.EditValueChanged, AddressOf InplaceEditor_EditValueChanged


                grdProfiles.RepositoryItems.Add(loInplaceBasis)

            Next
            gvProfiles.RefreshData()
        Else
            'Add one row for the file.
            Dim loRecord As New ProfileSelectorRecord

            loRecord.FileKey = aoFile.Key.GetValue
            loRecord.FileName = aoFile.Name
            loRecord.Interval = aoFile.SampleInterval.GetValue(leUnit)

            ' In file mode the selection is looked up by file key alone.
            If moSelections.Contains(aoFile.Key.GetValue) Then
                loRecord.Basis = moSelections(aoFile.Key.GetValue).IsReference.GetValue
                loRecord.ProfileSelected = True
                If Not moSelections(aoFile.Key.GetValue).IsReference.GetValue Then
                    loRecord.Run = moSelections(aoFile.Key.GetValue).RunNumber.ToString()
                End If
                loRecord.Section = aoFile.Sections(moSelections(loRecord.Key).SectionKey.GetValue)
                loRecord.Apply250Filter = moSelections(loRecord.Key).WavelengthFilterInputs.Apply250Filter.GetValue
            End If
            moRecords.Add(loRecord)

            'Add a checkbox for each file
            UpdateAvailable()

            Dim loInplaceBasis As New DevExpress.XtraEditors.Repository.RepositoryItemCheckEdit
            loInplaceBasis.GlyphAlignment = DevExpress.Utils.HorzAlignment.Near
            loInplaceBasis.Name = "file-" & aoFile.Key.GetValue
            loInplaceBasis.Caption = aoFile.Name
            loInplaceBasis.Tag = "file"

            AddHandler loInplaceBasis.EditValueChanged, AddressOf InplaceEditor_EditValueChanged

            grdProfiles.RepositoryItems.Add(loInplaceBasis)

        End If

        ' Sorting after every add keeps row handles matching list order for the handlers that
        ' index moRecords by row handle.
        moRecords.Sort(_ProfileSelectionComparer)

    End Sub

    Friend Sub ClearData()
        ' Clearing the project detaches all project and file event handlers before the grid is
        ' unbound.
        CurrentProject = Nothing
        grdProfiles.DataSource = Nothing
    End Sub

    Friend Sub LoadProfiles(abShowProfiles As Boolean, abShowBasis As Boolean, abShowSection As Boolean, abShowRun As Boolean, abShowFilter As Boolean)
        ' Ready stays False until the end of the method, so grid value changes during the rebuild
        ' are ignored.
        Ready = False

        gvProfiles.BeginUpdate()

        ' With profile rows, File shows the name as read-only, mergeable text and Profile carries
        ' the check box; without them, File itself is the check box bound to ProfileSelected.
        If abShowProfiles Then
            colFile.OptionsColumn.AllowMerge = DevExpress.Utils.DefaultBoolean.True
            colFile.FieldName = "FileName"
            colProfile.FieldName = "ProfileSelected"

        Else
            colFile.OptionsColumn.AllowMerge = DevExpress.Utils.DefaultBoolean.False
            colFile.FieldName = "ProfileSelected"
        End If
        colFile.OptionsColumn.ReadOnly = abShowProfiles

        colProfile.Visible = abShowProfiles
        colBasis.Visible = abShowBasis
        colSection.Visible = abShowSection
        colRun.Visible = abShowRun
        If abShowFilter Then
            ' A Nothing array makes the comparison Nothing, which If treats as False, so it takes
            ' the same branch as an empty array and falls back to the standalone 250 filter
            ' column.
            If miAvailableFilterTypes?.Length > 0 Then
                colFilter.Visible = True
                col250Filter.Visible = False
            Else
                colFilter.Visible = False
                col250Filter.Visible = AllowStandalone250Filter
            End If
        Else
            colFilter.Visible = False
            col250Filter.Visible = False
        End If

        If Workspace.Project IsNot Nothing Then
            If Workspace.Project.UsingMetric.GetValue() Then
                colInterval.Caption = $"{Strings.SampleInterval} (mm)"
            Else
                colInterval.Caption = $"{Strings.SampleInterval} (in)"
            End If

            ' Intervals display with two decimal places in the numeric "n" format.
            colInterval.DisplayFormat.Format = Utility.CreateNumberFormatInfo(2)
            colInterval.DisplayFormat.FormatString = "n"
            colInterval.DisplayFormat.FormatType = DevExpress.Utils.FormatType.Numeric
        End If

        With moRecords
            .Clear()
        End With

        ' Every editor with a Tag was created by this class, so all of them are dropped; designer
        ' editors have no Tag and stay.
        With grdProfiles.RepositoryItems
            For lil = .Count - 1 To 0 Step -1
                If .Item(lil).Tag IsNot Nothing Then
                    .Remove(.Item(lil))
                End If
            Next
        End With

        ' Files are added in name order, though AddFile re-sorts moRecords with the comparer after
        ' each one.
        For Each loFile In From item In Workspace.Project.Files Order By item.Name
            AddFile(loFile)
        Next

        ' Location text, section combos and filter links are rebuilt once all records exist, since
        ' they iterate over moRecords.
        UpdateAvailable()
        UpdateSections()
        UpdateFilters()

        'Ensure the control is bound to the collection.
        grdProfiles.DataSource = moRecords

        gvProfiles.EndUpdate()

        gvProfiles.BestFitColumns()

        ' Pops the False pushed at the start, re-enabling CellValueChanged.
        Ready = True

    End Sub

    Private Sub OpenLinkHandler(sender As Object, e As DevExpress.XtraEditors.Controls.OpenLinkEventArgs)
        Dim frm As New frmFilter
        Dim lsOrig As String
        Dim loSel As SelectedProfile

        ' The selection key is recovered by stripping "filter-" from the editor's name, the
        ' reverse of the naming in UpdateFilters.
        Dim loEdit As RepositoryItemHyperLinkEdit = CType(CType(sender, DevExpress.XtraEditors.HyperLinkEdit).Tag, RepositoryItemHyperLinkEdit)
        loSel = moSelections(loEdit.Name.Replace("filter-", ""))

        ' The filter's string form is saved so a change can be detected after the dialog, even
        ' though the dialog edits the inputs in place.
        lsOrig = loSel.WavelengthFilterInputs.ToString

        frm.ShowDialog(ParentForm, loSel.WavelengthFilterInputs, miAvailableFilterTypes)
        frm.Dispose()

        If lsOrig <> loSel.WavelengthFilterInputs.ToString Then

            ' A changed filter is copied to every other selection of the same file, which keeps
            ' their merged filter cells consistent.
            For Each loProfile In moSelections
                If loProfile.FileKey.GetValue = loSel.FileKey.GetValue AndAlso loProfile.Key <> loSel.Key Then
                    loProfile.WavelengthFilterInputs.CopyFrom(loSel.WavelengthFilterInputs)
                End If
            Next

            ' Rebuilds the link editors so their captions show the new filter text.
            UpdateFilters()

            RaiseEvent SelectionFilterChanged()
        End If
        ' Closes the hyperlink editor so the cell repaints with the rebuilt editor.
        gvProfiles.CloseEditor()
    End Sub

    Friend Sub UpdateLanguage()
        ' BeginUpdate and EndUpdate batch the caption changes into one repaint before the columns
        ' are refitted.
        gvProfiles.BeginUpdate()
        colAvailable.Caption = Strings.Profiles
        colFile.Caption = Strings.File
        colProfile.Caption = Strings.Profile
        colBasis.Caption = Strings.Basis
        colSection.Caption = Strings.Section
        colRun.Caption = Strings.Run
        colFilter.Caption = Strings.Filter
        col250Filter.Caption = Strings.Apply250Filter
        If Workspace.Project IsNot Nothing Then
            If Workspace.Project.UsingMetric.GetValue() Then
                colInterval.Caption = $"{Strings.SampleInterval} (mm)"
            Else
                colInterval.Caption = $"{Strings.SampleInterval} (in)"
            End If
        End If
        gvProfiles.EndUpdate()

        gvProfiles.BestFitColumns()

    End Sub

    Friend Sub UpdateRunNumbers()

        For Each loRec In moRecords

            ' Only selected, non-reference rows show a run number; the selection is looked up by
            ' file key, as in file mode.
            If loRec.ProfileSelected AndAlso Not moSelections(loRec.FileKey).IsReference.GetValue Then
                loRec.Run = moSelections(loRec.FileKey).RunNumber.ToString()
            Else
                loRec.Run = ""
            End If

        Next

        gvProfiles.RefreshData()

    End Sub

    Private Sub UpdateSections()
        ' Old section combos are unhooked before removal so their handler references do not keep
        ' them alive.
        With grdProfiles.RepositoryItems
            For lil = .Count - 1 To 0 Step -1
                If CStr(.Item(lil).Tag) = "section" Then
                    RemoveHandler CType(.Item(lil), RepositoryItemComboBox).EditValueChanged, AddressOf InplaceEditor_EditValueChanged
                    .Remove(.Item(lil))
                End If
            Next
        End With

        ' Only selected records get a combo, listing the file's sections except those of type
        ' Ignore.
        For Each loRecord In moRecords
            If moSelections.Contains(loRecord.Key) Then
                Dim loSect As New RepositoryItemComboBox
                loSect.Name = "section-" & loRecord.Key
                loSect.Tag = "section"
                loSect.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.HideTextEditor

                'Make sure to add any missing sections to the selection.
                For Each loSection In Workspace.Project.Files(moSelections(loRecord.Key).FileKey.GetValue).Sections
                    If loSection.Type.GetValue <> eSectionType.Ignore Then
                        loSect.Items.Add(loSection)
                    End If
                Next

                AddHandler loSect.EditValueChanged, AddressOf InplaceEditor_EditValueChanged

                grdProfiles.RepositoryItems.Add(loSect)
            End If
        Next

        gvProfiles.RefreshData()
    End Sub

    ''' <summary>
    ''' Recreates one hyperlink editor per selected record, captioned with its filter inputs and
    ''' opening the filter dialog through OpenLinkHandler on a single click.
    ''' </summary>
    Private Sub UpdateFilters()
        With grdProfiles.RepositoryItems
            For lil = .Count - 1 To 0 Step -1
                If CStr(.Item(lil).Tag) = "filter" Then
                    RemoveHandler CType(.Item(lil), RepositoryItemHyperLinkEdit).EditValueChanged, AddressOf InplaceEditor_EditValueChanged
                    .Remove(.Item(lil))
                End If
            Next
        End With

        For Each loRecord In moRecords
            If moSelections.Contains(loRecord.Key) Then
                Dim eFilterSelector As New DevExpress.XtraEditors.Repository.RepositoryItemHyperLinkEdit
                eFilterSelector.Appearance.ForeColor = Color.Blue
                eFilterSelector.Name = $"filter-{loRecord.Key}"
                eFilterSelector.Caption = moSelections(loRecord.Key).WavelengthFilterInputs.ToString
                eFilterSelector.SingleClick = True
                eFilterSelector.Tag = "filter"

                AddHandler eFilterSelector.OpenLink, AddressOf OpenLinkHandler

                grdProfiles.RepositoryItems.Add(eFilterSelector)


                ' Selected rows leave the text empty because the link caption is shown; unselected
                ' rows show the localised None text.
                loRecord.Filter = ""
            Else
                loRecord.Filter = Strings.None
            End If
        Next

        colFilter.BestFit()

    End Sub

    ''' <summary>
    ''' Fills each record's location text from its file's channels: both give "Left + Right", one
    ''' gives its own name, and a file with neither keeps its previous text.
    ''' </summary>
    Private Sub UpdateAvailable()
        gvProfiles.BeginDataUpdate()

        With Workspace.Project.Files
            For Each loRecord In moRecords
                If .Item(loRecord.FileKey).Profiles.Contains(eChannelType.Left) Then
                    If .Item(loRecord.FileKey).Profiles.Contains(eChannelType.Right) Then
                        loRecord.AvailableLocations = Strings.Left & " + " & Strings.Right
                    Else
                        loRecord.AvailableLocations = Strings.Left
                    End If
                ElseIf .Item(loRecord.FileKey).Profiles.Contains(eChannelType.Right) Then
                    loRecord.AvailableLocations = Strings.Right
                End If
            Next
        End With

        colAvailable.BestFit()


        gvProfiles.EndDataUpdate()

    End Sub

#End Region ' Methods

End Class
