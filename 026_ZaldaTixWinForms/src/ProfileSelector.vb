' Shows the loaded project's files, or each profile within each file, in a grid and lets the user
' tick which ones go into a shared selected-profile collection, with per-row basis, run, section
' and wavelength-filter settings. LoadProfiles sets up the columns, rebuilds ProfileList from the
' project files through AddFile, creates the per-row editors keyed by name, and binds the list to
' the grid. Grid edits reach grdProfilesView_CellValueChanged, which writes them into the
' selected-profile collection and raises SelectionChanged or SelectionAdded for the host. Project
' events keep rows and editors in step with files and sections as they change. A stack of flags
' keeps the edit handlers inactive while loading, and the host must set the selected-profile
' collection and filters before calling LoadProfiles.
Imports DevExpress.Utils
Imports DevExpress.XtraEditors
Imports DevExpress.XtraEditors.Controls
Imports DevExpress.XtraEditors.Repository

Namespace ZaldaTix.WinForms
Partial Friend NotInheritable Class ProfileSelector
    Inherits DevExpress.XtraEditors.XtraUserControl

    ''' <summary>
    ''' When False, marking one row as basis clears the basis flag on every other row and on every
    ''' other selected entry.
    ''' </summary>
    Public Property AllowMultipleBasis As Boolean
    ''' <summary>
    ''' SelectionInProgress reads the top of this stack. The constructor seeds it with True, and
    ''' LoadProfiles pushes False for the whole rebuild and pops it afterwards, so edit handlers act
    ''' only while the top is True.
    ''' </summary>
    Private ReadOnly DisableUpdate As Stack(Of Boolean) = New Stack(Of Boolean)
    ''' <summary>
    ''' The grid's data source. Handlers index it directly with grid row handles, so they depend on
    ''' the grid showing rows in list order.
    ''' </summary>
    Dim ProfileList As List(Of ProfileSelectorRecord) = New List(Of ProfileSelectorRecord)
    ''' <summary>
    ''' Supplied by the host through SetSelectedProfiles and read throughout, so it must be set
    ''' before LoadProfiles. Entries are looked up by record key, and in the one-row-per-file layout
    ''' also by file key.
    ''' </summary>
    Private _SelectedProfiles As ZaldaTix.Common.SelectedProfileCollection
    ''' <summary>
    ''' Filter types passed to the filter dialog. A non-empty array shows the filter link column
    ''' instead of the Apply250Filter checkbox column.
    ''' </summary>
    Private Filters As LORDATIX.WavelengthFilterType.eWavelengthFilterType()
    ''' <summary>
    ''' Read only by LoadProfiles, and only when filters are requested and Filters is empty or
    ''' Nothing.
    ''' </summary>
    Public Property Show250Filter As Boolean

    ''' <summary>
    ''' Raised for a newly ticked row. The code right after the raise reads the entry back by key,
    ''' so the host's handler has to add it to the selected-profile collection.
    ''' </summary>
    Friend Event SelectionAdded(p0 As ProfileSelectorRecord)
    Friend Event SelectionChanged()

    Friend Event SelectionFilterChanged()

    Public Sub New()
        InitializeComponent()
        ' Seeds the stack so handlers are active until the first LoadProfiles call pushes False.
        DisableUpdate.Push(True)
        ' Project and file events can only be wired once a project exists, so that wiring waits
        ' for ProjectLoaded.
        AddHandler Common.Application.ProjectLoaded, AddressOf Application_ProjectLoaded
        AddHandler chkBasis.EditValueChanged, AddressOf InplaceEditor_EditValueChanged
    End Sub

#Region "Project Events"

    ''' <summary>
    ''' Runs on every project load and routes file additions and removals, section edits, data
    ''' changes and channel-type changes into the row list and editors.
    ''' </summary>
    Private Sub Application_ProjectLoaded()
        AddHandler Common.Application.Project.FileAdded, AddressOf Project_FileAdded

        AddHandler Common.Application.Project.Files.FileRemoved, AddressOf Files_FileRemoved
        AddHandler Common.Application.Project.Files.SectionAdded, AddressOf Files_SectionsChanged
        AddHandler Common.Application.Project.Files.SectionTypeChanged, AddressOf Files_SectionsChanged
        AddHandler Common.Application.Project.Files.SectionRemoved, AddressOf Files_SectionRemoved
        AddHandler Common.Application.Project.Files.SectionNameChanged, AddressOf Files_SectionsChanged
        AddHandler Common.Application.Project.Files.FileDataChanged, AddressOf Files_FileDataChanged
        AddHandler Common.Application.Project.Files.ProfileTypeChanged, AddressOf Files_ProfileTypeChanged
    End Sub

    ''' <summary>
    ''' Adds the file's rows, then refreshes and refits the grid. Event handlers call it, on the
    ''' control's thread when needed.
    ''' </summary>
    Private Sub AddFileFromEvent(File As LORDATIX.Profiles.File)
        AddFile(File)
        gvProfiles.RefreshData()
        gvProfiles.BestFitColumns()
    End Sub

    ''' <summary>
    ''' Runs after a batch of files has been added. It adds only files whose key no row holds yet,
    ''' so files already added through FileAdded are not listed twice. Invoke moves the work onto
    ''' the control's thread when the event is raised elsewhere.
    ''' </summary>
    Private Sub Project_DoneAddingFiles()
        For Each File In Common.Application.Project.Files
            Dim Add As Boolean = True
            For Each Row In ProfileList
                If Row.FileKey = File.Key.GetValue Then
                    Add = False
                    Exit For
                End If
            Next
            If Add Then
                If InvokeRequired Then
                    Me.Invoke(New Action(Of LORDATIX.Profiles.File)(AddressOf AddFileFromEvent), File)
                Else
                    AddFileFromEvent(File)
                End If
            End If
        Next
        If InvokeRequired Then
            Me.Invoke(New Action(AddressOf gvProfiles.BestFitColumns))
        Else
            gvProfiles.BestFitColumns()
        End If
    End Sub

    ''' <summary>
    ''' FileAdded may be raised off the UI thread, so Invoke runs AddFileFromEvent on the control's
    ''' thread.
    ''' </summary>
    Private Sub Project_FileAdded(e As LORDATIX.Profiles.File)
        If InvokeRequired Then
            Me.Invoke(New Action(Of LORDATIX.Profiles.File)(AddressOf AddFileFromEvent), e)
        Else
            AddFileFromEvent(e)
        End If
    End Sub

    ''' <summary>
    ''' Removes every row whose file key is e. The loop runs backwards so RemoveAt does not shift
    ''' rows that have not been checked yet.
    ''' </summary>
    Private Sub Files_FileRemoved(e As String, s As String)
        For i = ProfileList.Count - 1 To 0 Step -1
            If ProfileList(i).FileKey = e Then
                ProfileList.RemoveAt(i)
            End If
        Next
        gvProfiles.RefreshData()
        gvProfiles.BestFitColumns()
    End Sub

    ''' <summary>
    ''' Recomputes the file's sample interval in the project's current unit (millimetres when
    ''' metric, inches otherwise) and writes it to every row of that file.
    ''' </summary>
    Private Sub Files_FileDataChanged(e As String)
        Dim CurrentUnit As LORDATIX.eUnit
        If Common.Application.Project.UsingMetric.GetValue Then
            CurrentUnit = LORDATIX.eUnit.Millimeters
        Else
            CurrentUnit = LORDATIX.eUnit.Inches
        End If
        Dim SampleInt As Single = Common.Application.Project.Files(e).SampleInterval.GetValue(CurrentUnit)

        ' Intervals are refreshed only while the interval column is shown, and the update is
        ' batched between BeginUpdate and EndUpdate.
        If colInterval.Visible Then
            grdProfiles.BeginUpdate()
            For Each Record In ProfileList
                If Record.FileKey = e Then
                    Record.Interval = SampleInt
                End If
            Next
            grdProfiles.EndUpdate()
        End If
    End Sub

    Private Sub Files_SectionsChanged(e As String, s As String)
        UpdateSections()
    End Sub

    ''' <summary>
    ''' Rows of selected entries that point at the removed section get their Section rebuilt by
    ''' expanding the entry against the project files. The section combos are rebuilt after that.
    ''' </summary>
    Private Sub Files_SectionRemoved(e As String, s As String, t As LORDATIX.Profiles.eSectionType)
        For Each Record In ProfileList
            If Record.Section IsNot Nothing AndAlso Record.Section.Key = s AndAlso _SelectedProfiles.Contains(Record.Key) Then
                Record.Section = _SelectedProfiles(Record.Key).Expand(Common.Application.Project.Files.AsReadOnlyDictionary).Section
            End If
        Next
        UpdateSections()
    End Sub

    ''' <summary>
    ''' The file's channel types changed, so the available-location text is recomputed for all rows.
    ''' </summary>
    Private Sub Files_ProfileTypeChanged(file As String, s As String)
        UpdateAvailable()
    End Sub

#End Region

    ''' <summary>
    ''' Shared handler for the in-place checkboxes and section combos. PostEditor pushes the pending
    ''' value into the data source at once, so CellValueChanged fires without the user leaving the
    ''' cell. A new section choice refits the section column.
    ''' </summary>
    Private Sub InplaceEditor_EditValueChanged(sender As Object, e As EventArgs)
        If SelectionInProgress Then
            gvProfiles.PostEditor 'Make sure the editvalue is sent to the datasource.
            If gvProfiles.FocusedColumn.Name = colSection.Name Then
                gvProfiles.FocusedColumn.BestFit
            End If
        End If
    End Sub

    Private Sub chkBasis_EditValueChanged(sender As Object, e As EventArgs) Handles chkBasis.EditValueChanged
        If SelectionInProgress Then
            gvProfiles.PostEditor 'Make sure the editvalue is sent to the datasource.
        End If
    End Sub

    Private Sub chk250Filter_EditValueChanged(sender As Object, e As EventArgs) Handles chk250Filter.EditValueChanged
        If SelectionInProgress Then
            gvProfiles.PostEditor 'Make sure the editvalue is sent to the datasource.
        End If
    End Sub

    ''' <summary>
    ''' Clicks in section cells raise SelectionChanged. Application.DoEvents runs first so pending
    ''' grid messages are processed before the host reacts.
    ''' </summary>
    Private Sub grdProfiles_MouseClick(sender As Object, e As MouseEventArgs) Handles grdProfiles.MouseClick
        Dim Hit As DevExpress.XtraGrid.Views.Grid.ViewInfo.GridHitInfo = gvProfiles.CalcHitInfo(New Point(e.X, e.Y))

        If Hit.InRowCell AndAlso Hit.Column.Name = colFilter.Name AndAlso _SelectedProfiles.Contains(ProfileList(Hit.RowHandle).Key) Then
        ElseIf Hit.InRowCell AndAlso Hit.Column.Name = colSection.Name Then
            Application.DoEvents()
            RaiseEvent SelectionChanged()
        End If
    End Sub

    Private Sub grdProfilesView_CellMerge(sender As Object, e As DevExpress.XtraGrid.Views.Grid.CellMergeEventArgs) Handles gvProfiles.CellMerge
        ' Filter, section and interval values are per file, so adjacent rows with the same file
        ' key merge into one cell. For example, two profile rows of file "A" show a single section
        ' cell.
        If e.Column.Name = colFilter.Name Or e.Column.Name = colSection.Name Or e.Column.Name = colInterval.Name Then
            e.Merge = ProfileList(e.RowHandle1).FileKey = ProfileList(e.RowHandle2).FileKey
            e.Handled = True
        End If
    End Sub

    ''' <summary>
    ''' Writes one edited row back into the selected-profile collection. It has three outcomes: an
    ''' already-selected row updates its entry, a newly ticked row is handed to the host, and an
    ''' unticked row is removed.
    ''' </summary>
    Private Sub grdProfilesView_CellValueChanged(sender As Object, e As DevExpress.XtraGrid.Views.Base.CellValueChangedEventArgs) Handles gvProfiles.CellValueChanged
        If SelectionInProgress Then
            Application.DoEvents()
            Dim Record As ProfileSelectorRecord = ProfileList(e.RowHandle)
            Dim k As String = Record.Key
            If Record.ProfileSelected Then
                If _SelectedProfiles.Contains(Record.Key) Then
                    ' A basis row never carries a run number. When multiple bases are not allowed,
                    ' every other row and entry loses its basis flag.
                    If Record.Basis Then
                        Record.Run = String.Empty
                        If Not Me.AllowMultipleBasis Then
                            For Each RecordA In ProfileList
                                If RecordA.Key <> Record.Key Then
                                    RecordA.Basis = False

                                    If _SelectedProfiles.Contains(RecordA.Key) Then
                                        _SelectedProfiles(RecordA.Key).IsReference.SetValue(False)
                                    End If
                                End If
                            Next
                        End If
                    End If
                    _SelectedProfiles(Record.Key).IsReference.SetValue(Record.Basis)

                    ' The run text is parsed only if it is numeric: "12" stores 12, while an empty
                    ' or non-numeric value stores 0.
                    If IsNumeric(Record.Run) Then
                        _SelectedProfiles(Record.Key).RunNumber.SetValue(CInt(Record.Run))
                    Else
                        _SelectedProfiles(Record.Key).RunNumber.SetValue(0)
                    End If

                    _SelectedProfiles(Record.Key).SectionKey.SetValue(Record.Section.Key)

                    _SelectedProfiles(Record.Key).WavelengthFilterInputs.Apply250Filter.SetValue(Record.Apply250Filter)

                    ' Section is a per-file setting. Every entry of the same file takes the edited
                    ' row's section key, then every row of that file refreshes its Section from
                    ' the expanded entry, which keeps the merged section cells consistent.
                    For Each Item In _SelectedProfiles
                        If Item.FileKey.GetValue = _SelectedProfiles(Record.Key).FileKey.GetValue Then
                            Item.SectionKey.SetValue(_SelectedProfiles(Record.Key).SectionKey.GetValue)
                        End If
                    Next

                    For Each R In ProfileList
                        If R.FileKey = _SelectedProfiles(k).FileKey.GetValue Then
                            R.Section = _SelectedProfiles(k).Expand(Common.Application.Project.Files.AsReadOnlyDictionary).Section
                        End If
                    Next

                    RaiseEvent SelectionChanged()
                Else
                    ' Newly ticked row: the host creates the entry in SelectionAdded. The row then
                    ' reads back its section and filter flag, and the editors are rebuilt so this
                    ' row gets its own combo and link.
                    Utils.AddTrace(Me.Name, "Selected New", Record.Key)
                    RaiseEvent SelectionAdded(Record)

                    Record.Section = _SelectedProfiles(Record.Key).Expand(Common.Application.Project.Files.AsReadOnlyDictionary).Section
                    Record.Apply250Filter = _SelectedProfiles(Record.Key).WavelengthFilterInputs.Apply250Filter.GetValue

                    UpdateFilters()
                    UpdateSections()
                End If
            Else
                ' Unticked row: its entry is dropped and its basis and run are cleared. Rebuilding
                ' the editors removes this row's section combo and filter link.
                Utils.AddTrace(Me.Name, "De-Selected", Record.Key)
                _SelectedProfiles.Remove(Record.Key)
                RaiseEvent SelectionChanged()

                Record.Basis = False
                Record.Run = String.Empty
                UpdateFilters()
                UpdateSections()
            End If
        End If
    End Sub

    ''' <summary>
    ''' Chooses each row's editor by name, using the names built in AddFile, UpdateFilters and
    ''' UpdateSections. Integer.MinValue is the grid's invalid row handle and has no matching list
    ''' entry.
    ''' </summary>
    Private Sub grdProfilesView_CustomRowCellEdit(sender As Object, e As DevExpress.XtraGrid.Views.Grid.CustomRowCellEditEventArgs) Handles gvProfiles.CustomRowCellEdit
        If e.RowHandle <> Integer.MinValue Then
            If e.Column.Name = colFile.Name Then
                e.RepositoryItem = grdProfiles.RepositoryItems("Available" & ProfileList(e.RowHandle).FileKey)
            ElseIf e.Column.Name = colProfile.Name Then
                e.RepositoryItem = grdProfiles.RepositoryItems("Basis" & ProfileList(e.RowHandle).FileKey & "&" & ProfileList(e.RowHandle).ProfileKey)
            ElseIf e.Column.Name = colFilter.Name Then
                e.RepositoryItem = grdProfiles.RepositoryItems("Filter_" & ProfileList(e.RowHandle).Key)
            ElseIf e.Column.Name = colSection.Name Then
                e.RepositoryItem = grdProfiles.RepositoryItems("Section" & ProfileList(e.RowHandle).Key)
            End If
        End If
    End Sub

    ''' <summary>
    ''' On selected rows the filter text is blue. Unselected rows are greyed out except for the file
    ''' and profile columns, which hold the tick box.
    ''' </summary>
    Private Sub grdProfilesView_RowCellStyle(sender As Object, e As DevExpress.XtraGrid.Views.Grid.RowCellStyleEventArgs) Handles gvProfiles.RowCellStyle
        If e.RowHandle <> Integer.MinValue Then
            If e.Column.Name = colFilter.Name AndAlso ProfileList(e.RowHandle).ProfileSelected Then
                e.Appearance.ForeColor = Color.Blue
            End If
            If Not ProfileList(e.RowHandle).ProfileSelected AndAlso Not e.Column.Name = colFile.Name AndAlso Not e.Column.Name = colProfile.Name Then
                e.Appearance.BackColor = grdProfiles.ReadOnlyColor
            End If
        End If
    End Sub

    ''' <summary>
    ''' Matches the greying above: on an unselected row only the file and profile columns open an
    ''' editor, so ticking is the only possible edit.
    ''' </summary>
    Private Sub grdProfilesView_ShowingEditor(sender As Object, e As System.ComponentModel.CancelEventArgs) Handles gvProfiles.ShowingEditor
        If Not ProfileList(gvProfiles.FocusedRowHandle).ProfileSelected Then
            e.Cancel = Not gvProfiles.FocusedColumn.Name = colFile.Name AndAlso Not gvProfiles.FocusedColumn.Name = colProfile.Name
        End If
    End Sub

    ''' <summary>
    ''' True only while the top of DisableUpdate is True.
    ''' </summary>
    Private ReadOnly Property SelectionInProgress As Boolean
        Get
            Return DisableUpdate.Peek
        End Get
    End Property

    ''' <summary>
    ''' False pushes a False flag, which disables the handlers; True pops it, which restores the
    ''' flag underneath. Calls must pair, with False first, or the constructor's seed would be
    ''' popped.
    ''' </summary>
    Private Sub SetSelectionInProgress(value As Boolean)
        If value Then
            DisableUpdate.Pop()
        Else
            DisableUpdate.Push(False)
        End If
    End Sub

    ''' <summary>
    ''' Must be assigned before LoadProfiles, which decides the filter column layout from it.
    ''' </summary>
    Friend WriteOnly Property SetFilters As LORDATIX.WavelengthFilterType.eWavelengthFilterType()
        Set(ByVal value As LORDATIX.WavelengthFilterType.eWavelengthFilterType())
            Filters = value
        End Set
    End Property

    Friend WriteOnly Property SetSelectedProfiles As ZaldaTix.Common.SelectedProfileCollection
        Set(ByVal value As ZaldaTix.Common.SelectedProfileCollection)
            _SelectedProfiles = value
        End Set
    End Property

    ''' <summary>
    ''' Sets colInterval's visibility, which also decides whether Files_FileDataChanged updates
    ''' intervals.
    ''' </summary>
    Friend WriteOnly Property ShowRunColumn As Boolean
        Set(ByVal value As Boolean)
            colInterval.Visible = value
        End Set
    End Property

    ''' <summary>
    ''' A VisibleIndex of -1 hides the column in the grid, and 2 places it third.
    ''' </summary>
    Friend WriteOnly Property ShowBasisColumn As Boolean
        Set(ByVal value As Boolean)
            If value Then
                colAvailable.VisibleIndex = 2
            Else
                colAvailable.VisibleIndex = -1
            End If
        End Set
    End Property

#Region "Data Display"

    ''' <summary>
    ''' Adds the rows for one file, in one of two layouts chosen by colProfile.Visible, which
    ''' LoadProfiles sets from ShowFile. Each new editor gets a Tag so the next LoadProfiles can
    ''' remove it.
    ''' </summary>
    Private Sub AddFile(File As LORDATIX.Profiles.File)

        Dim Record As ProfileSelectorRecord

        Dim CurrentUnit As LORDATIX.eUnit
        If Common.Application.Project.UsingMetric.GetValue Then
            CurrentUnit = LORDATIX.eUnit.Millimeters
        Else
            CurrentUnit = LORDATIX.eUnit.Inches
        End If

        If colProfile.Visible Then

            ' One row per profile, keyed by file and profile. Each row gets a checkbox editor
            ' named "Basis" plus the file key, "&" and the profile key, which CustomRowCellEdit
            ' looks up.
            For Each Profile As LORDATIX.Profiles.Profile In File.Profiles.Values
                Record = New ProfileSelectorRecord()
                Record.FileKey = File.Key.GetValue
                Record.FileName = File.Name
                Record.Interval = File.SampleInterval.GetValue(CurrentUnit)
                Record.ProfileName = Profile.Name.GetValue
                Record.ProfileKey = Profile.Key
                Record.ProfileSelected = _SelectedProfiles.Contains(File.Key.GetValue, Profile.Key)
                If Record.ProfileSelected Then
                    ' The section object is resolved from the file's sections using the key stored
                    ' in the entry.
                    Record.Section = File.Sections(_SelectedProfiles(Record.Key).SectionKey.GetValue)
                    Record.Basis = _SelectedProfiles(Record.Key).IsReference.GetValue
                    Record.Apply250Filter = _SelectedProfiles(Record.Key).WavelengthFilterInputs.Apply250Filter.GetValue
                End If
                ProfileList.Add(Record)

                Dim Item As New RepositoryItemCheckEdit
                Item.GlyphAlignment = HorzAlignment.Near
                Item.Name = "Basis" & File.Key.GetValue & "&" & Profile.Key
                Item.Caption = Profile.Name.GetValue
                Item.Tag = TagText.Basis
                AddHandler Item.EditValueChanged, AddressOf InplaceEditor_EditValueChanged
                grdProfiles.RepositoryItems.Add(Item)

            Next

        Else

            ' One row per file, matched against the selection by file key, with an "Available"
            ' checkbox editor per file.
            Record = New ProfileSelectorRecord()
            Record.FileKey = File.Key.GetValue
            Record.FileName = File.Name
            Record.Interval = File.SampleInterval.GetValue(CurrentUnit)

            If _SelectedProfiles.Contains(File.Key.GetValue) Then
                Record.Basis = _SelectedProfiles(File.Key.GetValue).IsReference.GetValue
                Record.ProfileSelected = True
                ' Run text is filled only for entries that are not the basis.
                If Not _SelectedProfiles(File.Key.GetValue).IsReference.GetValue Then
                    Record.Run = _SelectedProfiles(File.Key.GetValue).RunNumber.ToString
                End If

                Record.Section = File.Sections(_SelectedProfiles(Record.Key).SectionKey.GetValue)
                Record.Apply250Filter = _SelectedProfiles(Record.Key).WavelengthFilterInputs.Apply250Filter.GetValue
            End If

            ProfileList.Add(Record)
            ' Recomputes the location text for all rows, including the one just added.
            UpdateAvailable()

            Dim Item As New RepositoryItemCheckEdit
            Item.GlyphAlignment = HorzAlignment.Near
            Item.Name = "Available" & File.Key.GetValue
            Item.Caption = File.Name
            Item.Tag = TagText.Available
            AddHandler Item.EditValueChanged, AddressOf InplaceEditor_EditValueChanged
            grdProfiles.RepositoryItems.Add(Item)
        End If

        ' Re-sorts the whole list after each file, so row order follows the record's own
        ' comparison.
        ProfileList.Sort()

    End Sub

    ''' <summary>
    ''' Stops reacting to batch file additions and unbinds the grid. LoadProfiles has to run again
    ''' to show data.
    ''' </summary>
    Friend Sub ClearData()
        RemoveHandler Common.Application.Project.DoneAddingFiles, AddressOf Project_DoneAddingFiles
        grdProfiles.DataSource = Nothing
    End Sub

    ''' <summary>
    ''' Rebuilds the control with the handlers disabled throughout. Removing the DoneAddingFiles
    ''' handler before adding it keeps a single subscription across repeated calls.
    ''' </summary>
    Friend Sub LoadProfiles(ShowFile As Boolean, ShowCombinedUnits As Boolean, ShowLocation As Boolean, ShowSampleCount As Boolean, ShowFilter As Boolean)
        SetSelectionInProgress(False)
        RemoveHandler Common.Application.Project.DoneAddingFiles, AddressOf Project_DoneAddingFiles
        AddHandler Common.Application.Project.DoneAddingFiles, AddressOf Project_DoneAddingFiles

        gvProfiles.BeginUpdate()

        'SHOW HEADERS

        If ShowFile Then
            ' With ShowFile, the file column shows the file name and is read-only, and the profile
            ' column carries the tick box. Otherwise the file column is the tick box.
            colFile.OptionsColumn.AllowMerge = DefaultBoolean.True
            colFile.FieldName = "FileSelector"
            colProfile.FieldName = "Available"

        Else
            colFile.OptionsColumn.AllowMerge = DefaultBoolean.False
            colFile.FieldName = "Available"
        End If

        colFile.OptionsColumn.ReadOnly = ShowFile

        colProfile.Visible = ShowFile
        colBasis.Visible = ShowCombinedUnits
        colSection.Visible = ShowLocation
        colRun.Visible = ShowSampleCount

        If ShowFilter Then
            ' If Filters is Nothing, the nullable comparison yields Nothing, which If treats as
            ' False, so the Apply250Filter branch is used.
            If Filters?.Length > 0 Then
                colFilter.Visible = True
                col250Filter.Visible = False
            Else
                colFilter.Visible = False
                col250Filter.Visible = Me.Show250Filter
            End If
        Else
            colFilter.Visible = False
            col250Filter.Visible = False
        End If
        ' Caption unit and the four-decimal numeric format are applied only when a project is
        ' loaded.
        If Not Common.Application.Project Is Nothing Then
            If Common.Application.Project.UsingMetric.GetValue Then
                colInterval.Caption = My.Resources.Strings.SampleInterval & " [mm]"
            Else
                colInterval.Caption = My.Resources.Strings.SampleInterval & " [in]"
            End If
            colInterval.DisplayFormat.Format = LORDATIX.Utility.CreateNumberFormatInfo(2)
            colInterval.DisplayFormat.FormatString = "N4"
            colInterval.DisplayFormat.FormatType = DevExpress.Utils.FormatType.Numeric
        End If

        'LOAD DATA

        ProfileList.Clear()

        ' Drops every tagged repository item, which covers the per-row editors from earlier loads,
        ' and keeps untagged ones. The loop runs backwards so removal does not skip items.
        For i As Integer = grdProfiles.RepositoryItems.Count - 1 To 0 Step -1
            If Not grdProfiles.RepositoryItems(i).Tag Is Nothing Then
                grdProfiles.RepositoryItems.Remove(grdProfiles.RepositoryItems(i))
            End If
        Next

        For Each File As LORDATIX.Profiles.File In Common.Application.Project.Files
            AddFile(File)
        Next

        ' Rows must exist before their section and filter editors are built, and the grid is bound
        ' last while updates are still suspended.
        UpdateAvailable()
        UpdateSections()
        UpdateFilters()
        grdProfiles.DataSource = ProfileList

        gvProfiles.EndUpdate()
        gvProfiles.BestFitColumns()

        ' Pops the False pushed at the start and re-enables the edit handlers.
        SetSelectionInProgress(True)

    End Sub

    ''' <summary>
    ''' The clicked link's Tag holds its repository item. Stripping "Filter_" from that item's name
    ''' gives the selected-profile key, so "Filter_X" gives "X".
    ''' </summary>
    Private Sub OpenLinkHandler(sender As Object, e As DevExpress.XtraEditors.Controls.OpenLinkEventArgs)

        Dim DIalog As New frmFilter

        Dim OriginalValue As String
        Dim Repo As RepositoryItemHyperLinkEdit = CType(sender, HyperLinkEdit).Tag

        Dim SelectedProfile = _SelectedProfiles(Repo.Name.Replace("Filter_", String.Empty))

        ' The dialog edits the filter inputs in place, so a change is detected by comparing their
        ' text before and after.
        OriginalValue = SelectedProfile.WavelengthFilterInputs.ToString
        DIalog.ShowDialog(Me.ParentForm, SelectedProfile.WavelengthFilterInputs, Filters)
        DIalog.Dispose()

        If OriginalValue <> SelectedProfile.WavelengthFilterInputs.ToString Then
            ' Filters are per file: the new settings are copied to every other entry of the same
            ' file. The links are then rebuilt so their captions show the new text.
            For Each prof In _SelectedProfiles
                If prof.FileKey.GetValue = SelectedProfile.FileKey.GetValue AndAlso prof.Key <> SelectedProfile.Key Then
                    prof.WavelengthFilterInputs.CopyValues(SelectedProfile.WavelengthFilterInputs)
                End If
            Next
            UpdateFilters()
            RaiseEvent SelectionFilterChanged()
        End If
        ' Closes the hyperlink editor so the cell returns to display mode.
        gvProfiles.CloseEditor

    End Sub

    ''' <summary>
    ''' Sets column captions from resources. The interval caption ends in "[mm]" or "[in]" to match
    ''' the project's unit.
    ''' </summary>
    Friend Sub UpdateLanguage()
        gvProfiles.BeginUpdate()
        colAvailable.Caption = My.Resources.Strings.Profiles
        colFile.Caption = My.Resources.Strings.File
        colProfile.Caption = My.Resources.Strings.Profile
        colBasis.Caption = My.Resources.Strings.Basis
        colSection.Caption = My.Resources.Strings.Section
        colRun.Caption = My.Resources.Strings.Run
        colFilter.Caption = My.Resources.Strings.Filter
        col250Filter.Caption = My.Resources.Strings.Apply250Filter
        If Not Common.Application.Project Is Nothing Then
            If Common.Application.Project.UsingMetric.GetValue Then
                colInterval.Caption = My.Resources.Strings.SampleInterval & " [mm]"
            Else
                colInterval.Caption = My.Resources.Strings.SampleInterval & " [in]"
            End If
        End If
        gvProfiles.EndUpdate()
        gvProfiles.BestFitColumns()
    End Sub

    Friend Sub UpdateRunNumbers()
        For Each Profile In ProfileList
            ' Entries are looked up by file key, as AddFile does in the one-row-per-file layout.
            ' Unselected and basis rows get an empty run.
            If Profile.ProfileSelected AndAlso Not _SelectedProfiles(Profile.FileKey).IsReference.GetValue Then
                Profile.Run = _SelectedProfiles(Profile.FileKey).RunNumber.ToString
            Else
                Profile.Run = String.Empty
            End If
        Next
    End Sub

    ''' <summary>
    ''' Removes every section combo, unhooking its handler, then builds one combo per selected row.
    ''' Each combo lists that file's sections except those of type Ignore, and HideTextEditor makes
    ''' it pick-only.
    ''' </summary>
    Private Sub UpdateSections()
        Dim Repos As RepositoryItemCollection = grdProfiles.RepositoryItems
        For i = Repos.Count - 1 To 0 Step -1
            If CStr(Repos(i).Tag) = TagText.Section Then
                RemoveHandler DirectCast(Repos(i), RepositoryItemComboBox).EditValueChanged, AddressOf InplaceEditor_EditValueChanged
                Repos.Remove(Repos(i))
            End If
        Next

        For Each Profile In ProfileList
            If _SelectedProfiles.Contains(Profile.Key) Then
                Dim Combo = New RepositoryItemComboBox()
                Combo.Name = "Section" & Profile.Key
                Combo.Tag = TagText.Section
                Combo.TextEditStyle = TextEditStyles.HideTextEditor

                For Each s In Common.Application.Project.Files(_SelectedProfiles(Profile.Key).FileKey.GetValue).Sections
                    If s.Type.GetValue <> LORDATIX.Profiles.eSectionType.Ignore Then
                        Combo.Items.Add(s)
                    End If
                Next
                AddHandler Combo.EditValueChanged, AddressOf InplaceEditor_EditValueChanged
                grdProfiles.RepositoryItems.Add(Combo)
            End If
        Next
        ' RefreshData makes the grid ask CustomRowCellEdit again, so rows pick up the new combos.
        gvProfiles.RefreshData()
    End Sub

    ''' <summary>
    ''' Rebuilds the hyperlink filter editors the same way. Each link's caption is the entry's
    ''' filter text, and clicking it opens the dialog through OpenLinkHandler.
    ''' </summary>
    Private Sub UpdateFilters()
        Dim Repos As RepositoryItemCollection = grdProfiles.RepositoryItems
        For i = Repos.Count - 1 To 0 Step -1
            If CStr(Repos(i).Tag) = TagText.Filter Then
                RemoveHandler DirectCast(Repos(i), RepositoryItemHyperLinkEdit).EditValueChanged, AddressOf InplaceEditor_EditValueChanged
                Repos.Remove(Repos(i))
            End If
        Next

        For Each Profile In ProfileList
            If _SelectedProfiles.Contains(Profile.Key) Then
                Dim Link As New RepositoryItemHyperLinkEdit()
                Link.Appearance.ForeColor = Color.Blue
                Link.Name = "Filter_" & Profile.Key
                Link.Caption = _SelectedProfiles(Profile.Key).WavelengthFilterInputs.ToString
                Link.SingleClick = True
                Link.Tag = TagText.Filter
                AddHandler Link.OpenLink, AddressOf OpenLinkHandler
                grdProfiles.RepositoryItems.Add(Link)
                ' Selected rows leave Filter empty so the link caption is shown. Unselected rows
                ' show the localized "None".
                Profile.Filter = String.Empty
            Else
                Profile.Filter = My.Resources.Strings.None
            End If
        Next
        colFilter.BestFit()
    End Sub

    ''' <summary>
    ''' Builds each row's location text from the file's channels: "Left", "Right", or both joined by
    ''' ", ". A file with neither channel keeps the row's previous text.
    ''' </summary>
    Private Sub UpdateAvailable()
        gvProfiles.BeginDataUpdate()

        Dim Files As LORDATIX.Profiles.FileCollection = Common.Application.Project.Files
        For Each Record In ProfileList
            If Files(Record.FileKey).Profiles.Contains(LORDATIX.Profiles.eChannelType.Left) Then
                If Files(Record.FileKey).Profiles.Contains(LORDATIX.Profiles.eChannelType.Right) Then
                    Record.AvailableLocations = My.Resources.Strings.Left & ", " & My.Resources.Strings.Right
                Else
                    Record.AvailableLocations = My.Resources.Strings.Left
                End If
            ElseIf Files(Record.FileKey).Profiles.Contains(LORDATIX.Profiles.eChannelType.Right) Then
                Record.AvailableLocations = My.Resources.Strings.Right
            End If
        Next
        Files = Nothing

        colAvailable.BestFit()
        gvProfiles.EndDataUpdate()
    End Sub

#End Region

End Class

End Namespace
