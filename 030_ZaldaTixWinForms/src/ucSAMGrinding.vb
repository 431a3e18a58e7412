' A user control that edits the grinding strategy of the smoothness assurance analysis. It has
' strategy and grinder menus, a grid of grinding locations, the strategy's limits and a chart or
' map of the result. UpdateData takes the analysis from the project, fills the parameter controls,
' rebuilds the location table through LoadLocations and picks a view. Edits in the grid, the text
' boxes or the grinder inputs are written into the selected strategy, and GrindingChanged then
' clears the grinding results and revalidates them. The Ready flag is lowered while the code fills
' controls itself, so the change handlers do not write those values back. Show and Hide switch the
' ribbon items on and off and attach or release the map.
Imports System.ComponentModel
Imports System.Globalization
Imports DevExpress.XtraBars
Imports ZaldaTix.Common
Imports ZaldaTix.Common.Analyses.Grinding
Imports ZaldaTix.Common.Analyses.SAM
Imports ZaldaTix.Languages
Imports ZaldaTix.Wpf
Imports ZaldaTix.Reports.Analyses.SAM
Imports LORDATIX.Profiles
Imports LORDATIX.Units
Imports LORDATIX.UI.Win

''' <summary>
''' Holds one analysis reference at a time. UpdateData replaces it and ClearData drops it, and most
''' handlers use it without a null check, so they rely on UpdateData having run first.
''' </summary>
Friend NotInheritable Class ucSAMGrinding

#Region "Attributes and properties"

    ''' <summary>
    ''' Undefined is the starting value and also means that no view could be drawn. UpdateData
    ''' treats it as a signal to pick a default view.
    ''' </summary>
    Private Enum View
        Undefined
        ProfileChart
        GrindingMap
        ShortContinuousChart
        LongContinuousChart
    End Enum

    ''' <summary>
    ''' Set only in UpdateData and cleared in ClearData. Everything else reads the selected strategy
    ''' and the selected profiles through it.
    ''' </summary>
    Private Property moAnalysis As ZaldaTix.Common.Analyses.SAM.Analysis

    ''' <summary>
    ''' The DataTable bound to the grid. Columns are addressed by position: 0 enabled, 1 start, 2
    ''' stop, 3 direction, 4 head height, 5 warning text, 6 location key (hidden) and 7 length.
    ''' LoadLocations replaces the whole table.
    ''' </summary>
    Private Property Locations As DataTable
    ''' <summary>
    ''' Wraps the selected strategy's grinder for the inputs panel. AssignGrinder replaces it and
    ''' moves the PropertyChanged subscription to the new instance.
    ''' </summary>
    Private Property GrinderInputsVM As GrinderVM

    'Range of Y values for the visible locations in the chart.
    Private _ChartDataMinY As Double
    ''' <summary>
    ''' LoadVisualization stores these for the chart views, and RefreshLocations passes them on so
    ''' the location markers span the plotted data. The map view leaves them unchanged.
    ''' </summary>
    Private _ChartDataMaxY As Double

    Private _SelectedView As View
    'Which way to display the locations in the chart.
    Private Property SelectedView As View
        Get
            Return _SelectedView
        End Get
        Set(value As View)
            ' Assigning the current value does nothing, so it does not redraw. Any other value
            ' syncs the four view buttons and then redraws through LoadVisualization.
            If _SelectedView <> value Then
                _SelectedView = value
                tsbLongContinuousChart.Checked = value = View.LongContinuousChart
                tsbProfileChart.Checked = value = View.ProfileChart
                tsbGrindingMap.Checked = value = View.GrindingMap
                tsbShortContinuousChart.Checked = value = View.ShortContinuousChart
                LoadVisualization()
            End If
        End Set
    End Property

    ''' <summary>
    ''' Taken from MapUtils.MapInstance by AttachMap and set to Nothing again by Hide. It stays
    ''' Nothing when WPF hosting is unavailable or the selected profiles have no routes.
    ''' </summary>
    Private Property Map As MapControl

    Private Property Chart As ucChart

    ''' <summary>
    ''' The ribbon items are built in the constructor. Initialize places them in a ribbon group, and
    ''' Show and Hide switch their visibility.
    ''' </summary>
    Private ReadOnly tbbAutoGrind As BarButtonItem
    Private ReadOnly tbbStrategy As BarSubItem
    Private ReadOnly tbbGrinder As BarSubItem
    Private ReadOnly tbbLocations As BarSubItem
    Private ReadOnly tbbAddLocation As BarButtonItem
    Private ReadOnly tbbRemoveLocation As BarButtonItem
    Private ReadOnly tbbToggleLocations As BarButtonItem
    Private ReadOnly tbbLocationsBlanket As BarButtonItem
    Private ReadOnly tbbLocationsRefresh As BarButtonItem
    ''' <summary>
    ''' Grid editors for columns 1 and 2 (start and stop) and column 4 (head height). UpdateData
    ''' sets their numeric masks.
    ''' </summary>
    Private ReadOnly txtGrindingLocation As DevExpress.XtraEditors.Repository.RepositoryItemTextEdit
    Private ReadOnly txtHeadHeight As DevExpress.XtraEditors.Repository.RepositoryItemTextEdit

#End Region

#Region "Project"

    ''' <summary>
    ''' Subscribed in Show and removed in Hide. It redraws the current chart view onto the printing
    ''' chart with the print flag set to True. The map view adds nothing to the printout.
    ''' </summary>
    Private Sub chartLocations_DrawChartForPrinting(aoChart As ChartEx)
        Select Case SelectedView
            Case View.LongContinuousChart
                Call (New GrindingLongContinuousChart).Draw(aoChart, True, moAnalysis, ZaldaTix.Common.Workspace.Project.CreateUnitInfo())
            Case View.ProfileChart
                Call (New GrindingProfileChart).Draw(moAnalysis, aoChart, True)
            Case View.ShortContinuousChart
                Call (New GrindingShortContinuousChart).Draw(aoChart, True, moAnalysis, ZaldaTix.Common.Workspace.Project.CreateUnitInfo())
            Case View.GrindingMap
                Return
        End Select
    End Sub

#End Region

#Region "Form"

    Private Sub chkEnabled_EditValueChanged(sender As Object, e As EventArgs) Handles chkEnabled.EditValueChanged
        ' Posting the editor value at once makes CellValueChanged fire as soon as the box is
        ' ticked, not only when the editor closes.
        If Ready Then
            gvLocations.PostEditor()
        End If
    End Sub

    Private Sub ddDirection_EditValueChanged(sender As Object, e As EventArgs) Handles ddDirection.EditValueChanged
        ' Same as for the checkbox: posting the value makes a new direction reach CellValueChanged
        ' straight away.
        If Ready Then
            gvLocations.PostEditor()
        End If
    End Sub

    Private Sub gvLocations_CellValueChanged(sender As Object, e As DevExpress.XtraGrid.Views.Base.CellValueChangedEventArgs)
        If Ready Then
            ' The edited row goes back into the location its hidden key names, and the row then
            ' shows the snapped values.
            Dim loRow = gvLocations.GetFocusedDataRow
            ' Column 6 holds the location's key, so the row finds its model by key and not by
            ' position. This still works after the user sorts the grid.
            Dim loLocation = moAnalysis.SelectedGrindingStrategy.GrindingLocations.Item(CStr(loRow.Item(6)))
            ' The location values are read against the data file of the first selected profile, so
            ' at least one profile must be selected.
            Dim loFile = moAnalysis.FilesReadOnly(moAnalysis.SelectedProfiles.Item(0).FileKey.GetValue)
            Utils.ReadGrindingLocationRow(loRow, loLocation, loFile)
            ' Ready is lowered so that writing the snapped values back into the row does not
            ' re-enter this handler.
            Ready = False
            UpdateRowFromModel(loRow, loLocation)
            Ready = True
            ' A changed location makes the grinding results stale. They are cleared here, and
            ' RefreshLocations then recomputes the total and redraws the markers.
            moAnalysis.ClearAGAnalysis()
            RefreshLocations()
        End If
    End Sub

    Private Sub gvLocations_EndSorting(sender As Object, e As EventArgs)
        ' Only the first sorted column is resized to fit. With no sort column nothing happens.
        If gvLocations.SortedColumns.Count > 0 Then
            gvLocations.SortedColumns.Item(0).BestFit()
        End If
    End Sub

    Private Sub gvLocations_FocusedRowChanged(sender As Object, e As DevExpress.XtraGrid.Views.Base.FocusedRowChangedEventArgs)
        ' Toggle needs at least one row. Remove also needs a focused row, and Integer.MinValue is
        ' the grid's handle for "no valid row".
        Dim lbHasRows As Boolean = gvLocations.RowCount > 0
        tbbToggleLocations.Enabled = lbHasRows
        If lbHasRows AndAlso e.FocusedRowHandle <> Integer.MinValue Then
            tbbRemoveLocation.Enabled = True
        Else
            tbbRemoveLocation.Enabled = False
        End If
    End Sub

    Private Sub StrategyItemApply_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs)
        ' The pending grid edit is committed into the old strategy before the selection switches.
        ' The item's Description carries the strategy key set in tbbStrategy_GetItemData, and
        ' UpdateData then reloads every control for the newly selected strategy.
        FinishEditing()
        moAnalysis.SelectedGrindingStrategy = moAnalysis.GrindingStrategies(CType(e.Item, BarButtonItem).Description)
        GrindingChanged()
        UpdateData()
    End Sub

    Private Sub StrategyItemDelete_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs)
        ' OwnerItem is the strategy's sub-menu. Its Caption holds the strategy name used in the
        ' prompt, and its Description holds the key used to remove it.
        Dim mesg As String = Strings.StrategyDeleteConfirm + " '" + e.Link.OwnerItem.Caption + "'?"
        If (WindowsUtils.ShowMessageBox(Me, mesg, ZaldaTix.Languages.Strings.ZaldaTix, MessageBoxButtons.YesNo, MessageBoxIcon.Exclamation) = DialogResult.Yes) Then
            moAnalysis.GrindingStrategies.Remove(e.Link.OwnerItem.Description)
            UpdateData()
        End If
    End Sub

    Private Sub tbbStrategyManageRename_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs)
        Dim strategyName As String
        Dim loStrategy As GrindingStrategy = moAnalysis.GrindingStrategies(e.Item.Description)
        Using ib As New InputDialog
            strategyName = ib.InputBox(ParentForm, "", ZaldaTix.Languages.Strings.ZaldaTix, loStrategy.Name.GetValue).Trim
        End Using
        ' Blank or whitespace-only input leaves the name unchanged, because the result is trimmed
        ' before the length test.
        If (strategyName.Length > 0) Then
            loStrategy.Name.SetValue(strategyName)
        End If
    End Sub

    Private Sub tbbStrategy_CloseUp(sender As Object, e As EventArgs)
        ' Removes the menu items that were built when the menu opened, so the next opening builds
        ' a fresh list. The loop runs backwards because each removal shortens ItemLinks.
        For liIndex As Integer = tbbStrategy.ItemLinks.Count - 1 To 0 Step -1
            tbbStrategy.Manager.Items.Remove(tbbStrategy.ItemLinks(liIndex).Item)
        Next
    End Sub

    Private Sub StrategyNew_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs)
        Dim strategyName As String
        Using ib As New InputDialog
            strategyName = ib.InputBox(ParentForm, "Create a new strategy using the default template values.", ZaldaTix.Languages.Strings.ZaldaTix, "").Trim
        End Using
        ' An empty name cancels the command. Otherwise any grid edit is committed, a new strategy
        ' is added and selected, and UpdateData shows it.
        If (strategyName?.Length > 0) Then
            FinishEditing()
            Dim loStrategy As GrindingStrategy
            loStrategy = moAnalysis.AddNewStrategy()
            loStrategy.Name.SetValue(strategyName)
            moAnalysis.SelectedGrindingStrategy = loStrategy
            UpdateData()
        End If

    End Sub

    Private Sub StrategySave_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs)
        Dim strategyName As String
        Using ib As New InputDialog
            strategyName = ib.InputBox(ParentForm, "Save current values to a new strategy.", ZaldaTix.Languages.Strings.ZaldaTix, "").Trim
        End Using
        If (strategyName?.Length > 0) Then
            FinishEditing()
            Dim loStrategy As New GrindingStrategy
            ' The selected strategy's values are copied into a new instance, which then gets its
            ' own name and is added and selected. The earlier strategy keeps its values.
            moAnalysis.SelectedGrindingStrategy.CopyTo(loStrategy, False)
            loStrategy.Name.SetValue(strategyName)
            moAnalysis.GrindingStrategies.Add(loStrategy)
            moAnalysis.SelectedGrindingStrategy = loStrategy
            UpdateData()
        End If
    End Sub

    ''' <summary>
    ''' Builds the strategy menu each time it opens. Only strategies whose FileKey matches the first
    ''' selected profile's file are listed, sorted by name. Each one gets an Apply, Rename and
    ''' Delete sub-menu whose items carry the strategy key in Description.
    ''' </summary>
    Private Sub tbbStrategy_GetItemData(sender As Object, e As EventArgs)
        Dim lsFileKey = moAnalysis.SelectedProfiles(0).FileKey.GetValue()
        Dim loGroup As BarSubItem
        Dim loItem As BarButtonItem
        Dim lsSelectedKey = moAnalysis.SelectedGrindingStrategy.Key
        For Each loStrategy In moAnalysis.GrindingStrategies.OrderBy(Function(item) item.Name.GetValue)
            If loStrategy.FileKey.GetValue() = lsFileKey Then
                loGroup = New BarSubItem
                loGroup.Caption = loStrategy.Name.GetValue()
                loGroup.Description = loStrategy.Key
                tbbStrategy.ItemLinks.Add(loGroup)
                'Apply
                loItem = New BarButtonItem
                loItem.Caption = Strings.Apply
                loItem.Description = loStrategy.Key
                AddHandler loItem.ItemClick, AddressOf StrategyItemApply_ItemClick
                loGroup.ItemLinks.Add(loItem)
                ' The selected strategy is shown in bold, and its Apply item is disabled because
                ' it is already applied.
                If loStrategy.Key = lsSelectedKey Then
                    loGroup.Appearance.Font = New Drawing.Font(loGroup.Font, FontStyle.Bold)
                    loItem.Enabled = False
                End If
                'Rename
                loItem = New BarButtonItem
                loItem.Caption = Strings.Rename
                loItem.Description = loStrategy.Key
                AddHandler loItem.ItemClick, AddressOf tbbStrategyManageRename_ItemClick
                loGroup.ItemLinks.Add(loItem)
                'Delete
                loItem = New BarButtonItem
                loItem.Caption = Strings.Delete
                loItem.Description = loStrategy.Key
                AddHandler loItem.ItemClick, AddressOf StrategyItemDelete_ItemClick
                loGroup.ItemLinks.Add(loItem)
            End If
        Next

        'New strategy
        loItem = New BarButtonItem()
        loItem.Caption = Strings.NewGrindingStrategy
        tbbStrategy.ItemLinks.Add(loItem)
        ' Links(0) exists only after the item has been added to ItemLinks, hence this order. The
        ' separator splits the strategy list from the New and Save commands.
        loItem.Links(0).BeginGroup = True

        AddHandler loItem.ItemClick, AddressOf StrategyNew_ItemClick

        'Save current values
        loItem = New BarButtonItem()
        loItem.Caption = "Save..."
        tbbStrategy.ItemLinks.Add(loItem)
        AddHandler loItem.ItemClick, AddressOf StrategySave_ItemClick
    End Sub

    Private Sub tbbGrinder_CloseUp(sender As Object, e As EventArgs)
        ' Removes the grinder items built when the menu opened, walking backwards so the indices
        ' stay valid.
        For i As Integer = tbbGrinder.ItemLinks.Count - 1 To 0 Step -1
            tbbGrinder.Manager.Items.Remove(tbbGrinder.ItemLinks(i).Item)
        Next
    End Sub

    ''' <summary>
    ''' Lists the custom grinders from the workspace options, sorted by name. Tag holds each
    ''' grinder's key for GrinderApply_ItemClick.
    ''' </summary>
    Private Sub tbbGrinder_GetItemData(sender As Object, e As EventArgs)
        Dim loItem As BarButtonItem

        'Populate the Grinding popup menu with the Grinders available in the File/Options.
        For Each grinder In Workspace.Options.CustomGrinders.OrderBy(Function(item) item.Name.GetValue())
            loItem = New BarButtonItem()
            loItem.PaintStyle = BarItemPaintStyle.Caption
            loItem.Caption = grinder.Name.GetValue()
            loItem.Tag = grinder.Key
            AddHandler loItem.ItemClick, AddressOf GrinderApply_ItemClick
            tbbGrinder.ItemLinks.Add(loItem)
        Next

    End Sub

    Private Sub GrinderApply_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs)
        ' Finds the grinder by the key stored in Tag and copies its values into the selected
        ' strategy's grinder. AssignGrinder then rebuilds the view model so the inputs panel shows
        ' the copied values.
        Workspace.Options.CustomGrinders.SingleOrDefault(Function(item) item.Key = CType(CType(e.Item, BarButtonItem).Tag, String)).CopyTo(moAnalysis.SelectedGrindingStrategy.Grinder, True)
        AssignGrinder(moAnalysis.SelectedGrindingStrategy.Grinder)
        GrindingChanged()
    End Sub

    Private Sub GrinderInputsVM_PropertyChanged(sender As Object, e As PropertyChangedEventArgs)
        ' Any edit in the grinder inputs panel makes the grinding results stale.
        GrindingChanged()
    End Sub

#End Region

#Region "Recommended Locations"
    Private Async Sub tbbAutoGrind_ItemClick(sender As System.Object, e As DevExpress.XtraBars.ItemClickEventArgs)
        Dim status = New StatusVM() With {.Message = "Creating suggested grinding locations..."}
        Dim statusDialog = Wpf.WpfHost.CreateStatusWindow(status, ParentForm)
        statusDialog.Show()

        ' The recommendation runs on a thread pool thread while the status window is shown. After
        ' the Await the code continues on the UI thread, so the grid and the chart can be updated.
        Dim result = Await Threading.Tasks.Task.Run(Function() moAnalysis.CreateRecommendedStrategy(moAnalysis.FilesReadOnly, moAnalysis.UnitInfo))

        statusDialog.Hide()

        GrindingChanged()
        ' LoadLocations rebuilds the table from the strategy, which now holds the recommended
        ' locations, and RefreshLocations redraws them.
        LoadLocations()
        RefreshLocations()
    End Sub

    Private Sub tbbToggleLocations_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs)
        ' The model and the rows are changed first, then the view is redrawn, and then the results
        ' are invalidated.
        ToggleLocations()
        RefreshLocations()
        GrindingChanged()
    End Sub

#End Region

#Region "Grinding locations"

    Private Sub tbbRemoveLocation_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs)
        RemoveCurrentLocation()
    End Sub

    Private Sub tbbAddLocation_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs)
        AddLocation()
    End Sub

    Private Sub tbbLocationsRefresh_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs)
        RefreshWarnings()
    End Sub

    Private Sub tbbLocationsBlanket_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs)
        ' Unlike the recommendation, the blanket grind runs on the UI thread. The control is
        ' blocked until it has finished.
        moAnalysis.ApplyBlanketGrind(moAnalysis.FilesReadOnly, moAnalysis.UnitInfo)
        GrindingChanged()
        LoadLocations()
        RefreshLocations()
    End Sub

#End Region

#Region "Form"

    Private Sub ucSAMGrinding_Load(
            sender As Object,
            e As EventArgs) Handles MyBase.Load
        ' The splitter is placed 4 pixels below the recommended-grinding group.
        SplitContainer1.SplitterDistance = grpRecommended.Bottom + 4
        ' An empty table is bound until UpdateData loads the real locations.
        Locations = New DataTable
        Locations.Locale = CultureInfo.CurrentCulture
        grdLocations.DataSource = Locations
        ' Each direction entry pairs a localized caption with its enum value. UpdateRowFromModel
        ' fills column 3 with the same ListItem type.
        ddDirection.Items.Add(New ListItem(Of eGrindingDirection)(Strings.Forward, eGrindingDirection.Forward))
        ddDirection.Items.Add(New ListItem(Of eGrindingDirection)(Strings.ForwardForward, eGrindingDirection.ForwardForward))
        ddDirection.Items.Add(New ListItem(Of eGrindingDirection)(Strings.ForwardReverse, eGrindingDirection.ForwardReverse))
        ddDirection.Items.Add(New ListItem(Of eGrindingDirection)(Strings.Reverse, eGrindingDirection.Reverse))
        ddDirection.Items.Add(New ListItem(Of eGrindingDirection)(Strings.ReverseForward, eGrindingDirection.ReverseForward))
        ddDirection.Items.Add(New ListItem(Of eGrindingDirection)(Strings.ReverseReverse, eGrindingDirection.ReverseReverse))

    End Sub

    Private Sub txtMaxGrindingDepth_TextChanged(sender As Object, e As EventArgs) Handles txtMaxGrindingDepth.TextChanged
        If Ready Then
            Dim lfNumber As Single
            ' Text that does not parse keeps the previous value. GrindingChanged still runs, so
            ' the results are cleared even when nothing was stored.
            If Single.TryParse(txtMaxGrindingDepth.Text, lfNumber) Then
                moAnalysis.SelectedGrindingStrategy.MaxGrindingDepth.SetValue(lfNumber)
            End If
            GrindingChanged()
        End If
    End Sub

    Private Sub txtMinGroundLength_TextChanged(sender As Object, e As EventArgs)
        ' Stores the parsed value only. Unlike the maximum depth it does not call GrindingChanged,
        ' and unparsable text is ignored.
        If Ready Then
            Dim lfNumber As Single
            If Single.TryParse(txtMinGroundLength.Text, lfNumber) Then
                moAnalysis.SelectedGrindingStrategy.MinGroundLength.SetValue(lfNumber)
            End If
        End If
    End Sub

    Private Sub txtMinGroundGap_TextChanged(sender As Object, e As EventArgs)
        ' Same as the minimum length: it stores the parsed value without invalidating the results.
        If Ready Then
            Dim lfNumber As Single
            If Single.TryParse(txtMinGroundGap.Text, lfNumber) Then
                moAnalysis.SelectedGrindingStrategy.MinGroundGap.SetValue(lfNumber)
            End If
        End If
    End Sub

    Private Sub chkAvoidDeepGrinding_CheckedChanged(sender As Object, e As EventArgs)
        If Ready Then
            moAnalysis.SelectedGrindingStrategy.AvoidDeepGrinding.SetValue(chkAvoidDeepGrinding.Checked)
        End If
    End Sub

    Private Sub chkMinGroundGap_CheckedChanged(sender As Object, e As EventArgs)
        If Ready Then
            ' The text box can be edited only while its checkbox is ticked, and the flag is stored
            ' in the strategy.
            txtMinGroundGap.Enabled = chkMinGroundGap.Checked
            moAnalysis.SelectedGrindingStrategy.UseMinGroundGap.SetValue(chkMinGroundGap.Checked)
        End If
    End Sub

    Private Sub chkMinGroundLength_CheckedChanged(sender As Object, e As EventArgs)
        If Ready Then
            txtMinGroundLength.Enabled = chkMinGroundLength.Checked
            moAnalysis.SelectedGrindingStrategy.UseMinGroundLength.SetValue(chkMinGroundLength.Checked)
        End If
    End Sub

    Private Sub Map_ExportToKML(asFile As String)
        ' Exports the whole project, with GrindingReports.CreateKML supplying the grinding
        ' content. The KMZ handler below does the same for KMZ.
        ZaldaTix.Reports.KML.ToKML(ZaldaTix.Common.Workspace.Project, asFile, AddressOf GrindingReports.CreateKML)
    End Sub
    Private Sub Map_ExportToKMZ(asFile As String)
        ZaldaTix.Reports.KML.ToKMZ(ZaldaTix.Common.Workspace.Project, asFile, AddressOf GrindingReports.CreateKML)
    End Sub

    Private Sub Map_MapCenterChanged(afLongitude As Double, afLatitude As Double)
        ' The map centre is saved into the analysis so DrawMap can restore it. The null check
        ' covers map events that arrive after ClearData.
        If moAnalysis IsNot Nothing Then
            moAnalysis.CenterLatitude.SetValue(afLatitude)
            moAnalysis.CenterLongitude.SetValue(afLongitude)
        End If
    End Sub

    Private Sub Map_ZoomChanged(aiLevel As Integer)
        If moAnalysis IsNot Nothing Then
            ' Writes the zoom level only when it differs from the stored value.
            If aiLevel <> moAnalysis.MapZoomLevel.GetValue() Then
                moAnalysis.MapZoomLevel.SetValue(aiLevel)
            End If
        End If
    End Sub

    Private Sub tsbProfileChart_Click(sender As Object, e As EventArgs)
        ' Checks the clicked button and clears the others in the strip. Assigning SelectedView
        ' then syncs the buttons again and redraws. The three handlers below do the same for their
        ' own view.
        If SelectedView <> View.ProfileChart Then
            Dim tsb As ToolStripButton
            For Each tsb In tsVisualization.Items
                If tsb Is sender Then
                    tsb.Checked = True
                Else
                    tsb.Checked = False
                End If
            Next
            SelectedView = View.ProfileChart
        End If
    End Sub

    Private Sub tsbGrindingMap_Click(sender As Object, e As EventArgs)
        If SelectedView <> View.GrindingMap Then
            Dim tsb As ToolStripButton
            For Each tsb In tsVisualization.Items
                If tsb Is sender Then
                    tsb.Checked = True
                Else
                    tsb.Checked = False
                End If
            Next
            SelectedView = View.GrindingMap
        End If
    End Sub

    Private Sub tsbShortContinuousChart_Click(sender As Object, e As EventArgs)
        If SelectedView <> View.ShortContinuousChart Then
            Dim tsb As ToolStripButton
            For Each tsb In tsVisualization.Items
                If tsb Is sender Then
                    tsb.Checked = True
                Else
                    tsb.Checked = False
                End If
            Next
            SelectedView = View.ShortContinuousChart
        End If
    End Sub

    Private Sub tsbLongContinuousChart_Click(sender As Object, e As EventArgs)
        If SelectedView <> View.LongContinuousChart Then
            Dim tsb As ToolStripButton
            For Each tsb In tsVisualization.Items
                If tsb Is sender Then
                    tsb.Checked = True
                Else
                    tsb.Checked = False
                End If
            Next
            SelectedView = View.LongContinuousChart
        End If
    End Sub

#End Region

#Region "Publics"

    ''' <summary>
    ''' Wires in code all the handlers the designer does not attach. It creates the chart host, the
    ''' grid editors and the ribbon items, which is why those fields can be ReadOnly.
    ''' </summary>
    Friend Sub New()

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.

        Chart = New ucChart()
        Chart.Dock = DockStyle.Fill
        ' The chart lives for the whole life of the control. The map is added to and removed from
        ' the same panel by AttachMap and Hide.
        pnlVisualization.Controls.Add(Chart)

        AddHandler chkAvoidDeepGrinding.CheckedChanged, AddressOf chkAvoidDeepGrinding_CheckedChanged
        AddHandler chkMinGroundGap.CheckedChanged, AddressOf chkMinGroundGap_CheckedChanged
        AddHandler chkMinGroundLength.CheckedChanged, AddressOf chkMinGroundLength_CheckedChanged
        AddHandler txtMinGroundGap.TextChanged, AddressOf txtMinGroundGap_TextChanged
        AddHandler txtMinGroundLength.TextChanged, AddressOf txtMinGroundLength_TextChanged

        gvLocations.OptionsCustomization.AllowSort = True
        AddHandler gvLocations.FocusedRowChanged, AddressOf gvLocations_FocusedRowChanged
        AddHandler gvLocations.EndSorting, AddressOf gvLocations_EndSorting

        ' The numeric editors reject empty input and show values in the mask format. The decimals
        ' set in UpdateData therefore also control what the grid displays.
        txtGrindingLocation = New DevExpress.XtraEditors.Repository.RepositoryItemTextEdit()
        txtGrindingLocation.AllowNullInput = DevExpress.Utils.DefaultBoolean.False
        txtGrindingLocation.Mask.MaskType = DevExpress.XtraEditors.Mask.MaskType.Numeric
        txtGrindingLocation.Mask.UseMaskAsDisplayFormat = True
        txtHeadHeight = New DevExpress.XtraEditors.Repository.RepositoryItemTextEdit()
        txtHeadHeight.AllowNullInput = DevExpress.Utils.DefaultBoolean.False
        txtHeadHeight.Mask.MaskType = DevExpress.XtraEditors.Mask.MaskType.Numeric
        txtHeadHeight.Mask.UseMaskAsDisplayFormat = True

        tbbAutoGrind = New BarButtonItem()
        tbbAutoGrind.RibbonStyle = DevExpress.XtraBars.Ribbon.RibbonItemStyles.SmallWithText
        AddHandler tbbAutoGrind.ItemClick, AddressOf tbbAutoGrind_ItemClick
        tbbLocationsBlanket = New BarButtonItem()
        tbbLocationsBlanket.RibbonStyle = DevExpress.XtraBars.Ribbon.RibbonItemStyles.SmallWithText
        AddHandler tbbLocationsBlanket.ItemClick, AddressOf tbbLocationsBlanket_ItemClick
        tbbStrategy = New BarSubItem()
        tbbStrategy.RibbonStyle = DevExpress.XtraBars.Ribbon.RibbonItemStyles.SmallWithText
        AddHandler tbbStrategy.CloseUp, AddressOf tbbStrategy_CloseUp
        AddHandler tbbStrategy.GetItemData, AddressOf tbbStrategy_GetItemData
        tbbGrinder = New BarSubItem()
        tbbGrinder.RibbonStyle = DevExpress.XtraBars.Ribbon.RibbonItemStyles.SmallWithText
        AddHandler tbbGrinder.CloseUp, AddressOf tbbGrinder_CloseUp
        AddHandler tbbGrinder.GetItemData, AddressOf tbbGrinder_GetItemData
        tbbLocations = New BarSubItem()
        tbbLocations.RibbonStyle = DevExpress.XtraBars.Ribbon.RibbonItemStyles.SmallWithText
        tbbAddLocation = New BarButtonItem()
        AddHandler tbbAddLocation.ItemClick, AddressOf tbbAddLocation_ItemClick
        tbbRemoveLocation = New BarButtonItem()
        AddHandler tbbRemoveLocation.ItemClick, AddressOf tbbRemoveLocation_ItemClick
        tbbToggleLocations = New BarButtonItem()
        AddHandler tbbToggleLocations.ItemClick, AddressOf tbbToggleLocations_ItemClick
        tbbLocationsRefresh = New BarButtonItem()
        AddHandler tbbLocationsRefresh.ItemClick, AddressOf tbbLocationsRefresh_ItemClick

        AddHandler tsbLongContinuousChart.Click, AddressOf tsbLongContinuousChart_Click
        AddHandler tsbProfileChart.Click, AddressOf tsbProfileChart_Click
        AddHandler tsbGrindingMap.Click, AddressOf tsbGrindingMap_Click
        AddHandler tsbShortContinuousChart.Click, AddressOf tsbShortContinuousChart_Click

        ' CellValueChanged is wired last, after the rest of the grid setup.
        AddHandler gvLocations.CellValueChanged, AddressOf gvLocations_CellValueChanged
    End Sub

    ''' <summary>
    ''' Shows the ribbon items, attaches and draws the map when possible, and subscribes the print
    ''' handler before the control becomes visible.
    ''' </summary>
    Public Overrides Sub Show()
        'Ribbon
        tbbAutoGrind.Visibility = BarItemVisibility.Always
        tbbLocationsBlanket.Visibility = BarItemVisibility.Always
        tbbStrategy.Visibility = BarItemVisibility.Always
        tbbGrinder.Visibility = BarItemVisibility.Always
        tbbLocations.Visibility = BarItemVisibility.Always

        'Set up the map when it shows otherwise there's an InvalidOperationException.
        AttachMap()
        ' DrawMap does nothing while Map is Nothing, so this is harmless when AttachMap did not
        ' attach a map.
        If Wpf.WpfHost.IsAvailable Then DrawMap()

        If SelectedView = View.GrindingMap Then
            ' When the map view is current, LoadVisualization brings the newly attached map to the
            ' front.
            LoadVisualization()
        End If

        AddHandler Chart.DrawChartForPrinting, AddressOf chartLocations_DrawChartForPrinting
        Visible = True
    End Sub

    Public Overrides Sub Hide()
        ' Undoes Show: it hides the ribbon items, unsubscribes the print handler and releases the
        ' map. The next Show attaches the map again.
        Visible = False

        'Ribbon
        tbbAutoGrind.Visibility = BarItemVisibility.Never
        tbbLocationsBlanket.Visibility = BarItemVisibility.Never
        tbbStrategy.Visibility = BarItemVisibility.Never
        tbbGrinder.Visibility = BarItemVisibility.Never
        tbbLocations.Visibility = BarItemVisibility.Never

        RemoveHandler Chart.DrawChartForPrinting, AddressOf chartLocations_DrawChartForPrinting

        If Map IsNot Nothing Then
            RemoveHandler Map.ExportToKML, AddressOf Map_ExportToKML
            RemoveHandler Map.ExportToKMZ, AddressOf Map_ExportToKMZ
            RemoveHandler Map.MapCenterChanged, AddressOf Map_MapCenterChanged
            RemoveHandler Map.ZoomChanged, AddressOf Map_ZoomChanged
            pnlVisualization.Controls.Remove(Map)
            Map = Nothing
        End If

    End Sub

    ''' <summary>
    ''' Runs only with WPF hosting available, routes in the selected profiles and no map attached
    ''' yet. Repeated calls therefore never add a second map.
    ''' </summary>
    Private Sub AttachMap()
        If Wpf.WpfHost.IsAvailable AndAlso moAnalysis.SelectedProfiles.HasRoutes(ZaldaTix.Common.Workspace.Project.Files) AndAlso Map Is Nothing Then
            Map = MapUtils.MapInstance
            Map.Dock = DockStyle.Fill
            pnlVisualization.Controls.Add(Map)
            Map.Visible = True
            ' The map's toolstrip is joined only when the map view is current. LoadVisualization
            ' swaps the toolstrips when the view changes later.
            If SelectedView = View.GrindingMap Then
                Map.BringToFront()
                tspVisualization.Join(Map.tsMap, tsVisualization.Right, 0)
            End If

            AddHandler Map.ExportToKML, AddressOf Map_ExportToKML
            AddHandler Map.ExportToKMZ, AddressOf Map_ExportToKMZ
            AddHandler Map.MapCenterChanged, AddressOf Map_MapCenterChanged
            AddHandler Map.ZoomChanged, AddressOf Map_ZoomChanged
        End If
    End Sub

    Friend Sub FinishEditing()
        ' Closing the active editor commits its value into the row, which fires CellValueChanged.
        ' Callers use this before they switch or create strategies.
        If grdLocations.ContainsFocus Then
            gvLocations.CloseEditor()
        End If
    End Sub

    ''' <summary>
    ''' Rebuilds the grid from the selected strategy through SAMGenerator with Ready lowered. It
    ''' keeps the scroll position, the focused row and the focused column across the rebuild.
    ''' </summary>
    Private Sub LoadLocations()
        'Save position of scroll bars and current selection for later restoration.
        Dim liTop As Integer = gvLocations.TopRowIndex
        Dim liOldRowFocus As Integer = gvLocations.FocusedRowHandle
        Dim liOldColFocus As Integer = -1
        If gvLocations.FocusedColumn IsNot Nothing Then
            liOldColFocus = gvLocations.FocusedColumn.AbsoluteIndex
        End If

        Ready = False
        gvLocations.BeginUpdate()

        If Locations IsNot Nothing Then
            ' The old table is disposed before a new one replaces it as the data source.
            Call Locations.Dispose()
        End If
        Locations = SAMGenerator.CreateGrindingLocationsTable(moAnalysis, True)
        grdLocations.DataSource = Locations

        gvLocations.PopulateColumns()
        grdLocations.UpdateColumnFormats()
        'the total item has the updated information are not Analysed
        If moAnalysis.SelectedProfiles.Count <> 0 AndAlso moAnalysis.Analyzed Then
            UpdateTotalGround()
        End If

        'This is a hack to avoid flickering when assigning these editors after the BeginUpdate.
        gvLocations.Columns(0).ColumnEdit = chkEnabled
        gvLocations.Columns(1).ColumnEdit = txtGrindingLocation
        gvLocations.Columns(2).ColumnEdit = txtGrindingLocation
        gvLocations.Columns(3).ColumnEdit = ddDirection
        gvLocations.Columns(4).ColumnEdit = txtHeadHeight
        'dynamically configure the Writeable of the specific column
        gvLocations.Columns(5).OptionsColumn.AllowEdit = False
        gvLocations.Columns(5).OptionsColumn.ReadOnly = True
        gvLocations.Columns(6).Visible = False
        'Length
        gvLocations.Columns(7).AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Far
        gvLocations.Columns(7).OptionsColumn.AllowEdit = False
        gvLocations.Columns(7).OptionsColumn.ReadOnly = True

        'Restore position and selection.
        If liTop < gvLocations.RowCount Then
            gvLocations.TopRowIndex = liTop
        End If
        If liOldRowFocus < gvLocations.RowCount Then
            gvLocations.FocusedRowHandle = liOldRowFocus
        End If
        If liOldColFocus <> -1 Then
            gvLocations.FocusedColumn = gvLocations.Columns.Item(liOldColFocus)
        End If

        gvLocations.EndUpdate()
        ' BestFitColumns runs after EndUpdate, once the rows have been laid out.
        gvLocations.BestFitColumns()
        Ready = True
    End Sub

    ''' <summary>
    ''' Drops the table, the analysis and the drawings. A later UpdateData must run before any
    ''' handler that uses moAnalysis.
    ''' </summary>
    Public Overrides Sub ClearData()
        If Locations IsNot Nothing Then
            Call Locations.Dispose()
            Locations = Nothing
        End If
        moAnalysis = Nothing
        Map?.ClearOverlays()
        Chart?.Clear()
        grdLocations.DataSource = Nothing
    End Sub

    ''' <summary>
    ''' Reloads everything for the project's current smoothness assurance analysis. It clears old
    ''' drawings, fetches the analysis again, sets the masks, fills the strategy controls, rebuilds
    ''' the grid and then picks and draws a view.
    ''' </summary>
    Public Overrides Sub UpdateData()
        'The project does not have registered events for the grinding.
        Dim ldefault As Boolean
        Dim lbSelectProfiles As Boolean
        Dim lsUnits As String = ""
        'reset old data on the map because moAnalysis instance is changed
        If Map IsNot Nothing Then
            Map.ClearOverlays()
        End If
        If Chart IsNot Nothing Then
            Chart.Clear()
        End If
        moAnalysis = ZaldaTix.Common.Workspace.Project.Analyses(eAnalysisType.SmoothnessAssurance)
        UpdateLanguage()
        ' The map view is possible only with WPF hosting available and routes in the selected
        ' profiles.
        lbSelectProfiles = Wpf.WpfHost.IsAvailable AndAlso moAnalysis.SelectedProfiles.HasRoutes(Workspace.Project.Files)
        ' Mask decimals: f6 with mileposts or for miles and meters, f2 for feet and f3 for
        ' kilometers. Any other unit leaves the mask empty.
        If Workspace.Project.UsingMileposts.GetValue() Then
            lsUnits = "f6"
        Else
            Select Case ZaldaTix.Common.Workspace.Project.DistanceUnit
                Case eUnit.Feet
                    lsUnits = "f2"
                Case eUnit.Kilometers
                    lsUnits = "f3"
                Case eUnit.Miles
                    lsUnits = "f6"
                Case eUnit.Meters
                    lsUnits = "f6"

            End Select
        End If

        Me.txtGrindingLocation.Mask.EditMask = lsUnits
        Me.txtHeadHeight.Mask.EditMask = "f2"
        ' Ready is lowered so that filling the text boxes and checkboxes does not write the values
        ' back into the strategy.
        Ready = False

        Dim loStrat As GrindingStrategy
        loStrat = moAnalysis.SelectedGrindingStrategy
        If loStrat IsNot Nothing Then
            txtMaxGrindingDepth.Text = loStrat.MaxGrindingDepth.ToString()
            AssignGrinder(loStrat.Grinder)
            chkAvoidDeepGrinding.Checked = loStrat.AvoidDeepGrinding.GetValue()
            chkMinGroundLength.Checked = loStrat.UseMinGroundLength.GetValue()
            txtMinGroundLength.Text = loStrat.MinGroundLength.ToString()
            chkMinGroundGap.Checked = loStrat.UseMinGroundGap.GetValue()
            txtMinGroundGap.Text = loStrat.MinGroundGap.ToString()
        End If
        ' The text boxes follow their checkboxes even when there is no selected strategy, and then
        ' the checkboxes keep their previous state.
        txtMinGroundGap.Enabled = chkMinGroundGap.Checked
        txtMinGroundLength.Enabled = chkMinGroundLength.Checked

        LoadLocations()

        'Visualization
        If moAnalysis.Results.Any(Function(item) item.Key.ItemType = eSAMResultType.ContinuousLong) Then
            tsbLongContinuousChart.Enabled = True
            tsbLongContinuousChart.Visible = True
        Else
            ldefault = ldefault OrElse tsbLongContinuousChart.Checked
            tsbLongContinuousChart.Enabled = False
            tsbLongContinuousChart.Visible = False
        End If
        If moAnalysis.Results.Any(Function(item) item.Key.ItemType = eSAMResultType.ContinuousShort) Then
            tsbShortContinuousChart.Enabled = True
            tsbShortContinuousChart.Visible = True
        Else
            ldefault = ldefault OrElse tsbShortContinuousChart.Checked
            tsbShortContinuousChart.Enabled = False
            tsbShortContinuousChart.Visible = False
        End If
        If lbSelectProfiles Then
            tsbGrindingMap.Enabled = True
            tsbGrindingMap.Visible = True
        Else
            ldefault = ldefault OrElse tsbGrindingMap.Checked
            tsbGrindingMap.Enabled = False
            tsbGrindingMap.Visible = False
        End If
        If moAnalysis.Results.Any(Function(item) item.Key.ItemType = eSAMResultType.FilteredProfile) Then
            tsbProfileChart.Enabled = True
            tsbProfileChart.Visible = True
        Else
            ldefault = ldefault OrElse tsbProfileChart.Checked
            tsbProfileChart.Enabled = False
            tsbProfileChart.Visible = False
        End If

        ' Preference order for a new view: profiles, then map, then short continuous, then long
        ' continuous. Example: only ContinuousShort results and no routes while Profiles was
        ' checked gives ldefault True and the ShortContinuousChart view.
        ldefault = ldefault OrElse SelectedView = View.Undefined
        If ldefault Then
            If moAnalysis.Results.Any(Function(item) item.Key.ItemType = eSAMResultType.FilteredProfile) Then
                SelectedView = View.ProfileChart
            Else
                If lbSelectProfiles Then
                    SelectedView = View.GrindingMap
                Else
                    If moAnalysis.Results.Any(Function(item) item.Key.ItemType = eSAMResultType.ContinuousShort) Then
                        SelectedView = View.ShortContinuousChart
                    ElseIf moAnalysis.Results.Any(Function(item) item.Key.ItemType = eSAMResultType.ContinuousLong) Then
                        SelectedView = View.LongContinuousChart
                    Else
                        SelectedView = View.Undefined
                        Chart?.Clear()
                        Map?.ClearOverlays()
                    End If
                End If
            End If
        Else
            ' The current view is still valid, but assigning it again would not redraw, so
            ' LoadVisualization is called directly.
            LoadVisualization()
        End If

        Ready = True
    End Sub

    ''' Assign the all the controls from the ribbons and context menu.
    Friend Sub Initialize(aGroup As DevExpress.XtraBars.Ribbon.RibbonPageGroup)
        aGroup.ItemLinks.Add(tbbStrategy)
        aGroup.ItemLinks.Add(tbbGrinder)
        aGroup.ItemLinks.Add(tbbLocations)
        tbbLocations.ItemLinks.Add(tbbAddLocation)
        tbbLocations.ItemLinks.Add(tbbRemoveLocation)
        tbbLocations.ItemLinks.Add(tbbToggleLocations)
        tbbLocations.ItemLinks.Add(tbbLocationsRefresh)
        tbbLocationsRefresh.Links(0).BeginGroup = True
        aGroup.ItemLinks.Add(tbbAutoGrind)
        aGroup.ItemLinks.Add(tbbLocationsBlanket)
        tbbAutoGrind.Links(0).BeginGroup = True
        Dim loSize As Size = Windows.Forms.TextRenderer.MeasureText(tbbGrinder.Caption, tbbGrinder.Font)
        ' All three menus get the grinder caption's width plus 20 percent, using the caption at
        ' the time of the call. For example, 50 px becomes 60 px.
        Dim liWidth As Integer = CInt(loSize.Width * 1.2)
        tbbGrinder.SmallWithTextWidth = liWidth
        tbbLocations.SmallWithTextWidth = liWidth
        tbbStrategy.SmallWithTextWidth = liWidth
    End Sub

    Public Overrides Sub UpdateLanguage()
        If ZaldaTix.Common.Workspace.Project IsNot Nothing Then
            ' The total-ground label takes meters or feet from the project's metric setting.
            If ZaldaTix.Common.Workspace.Project.UsingMetric.GetValue Then
                Me.lblTotalGround.Text = Strings.TotalGrinded & " " + UnitConversion.Units(eUnit.Meters).ToString(UnitFormat.ShortNameParantheses)
            Else
                Me.lblTotalGround.Text = Strings.TotalGrinded & " " + UnitConversion.Units(eUnit.Feet).ToString(UnitFormat.ShortNameParantheses)
            End If
        End If

        ' moAnalysis can still be Nothing here, for example after ClearData. The unit-bearing
        ' labels are then left unchanged.
        Dim loStrat As GrindingStrategy = moAnalysis?.SelectedGrindingStrategy
        If loStrat IsNot Nothing Then
            Me.lblMaxGrindingDepth.Text = $"{Strings.MaxGrindingDepth} ({loStrat.MaxGrindingDepth.Unit})"
            Me.chkMinGroundLength.Text = $"{Strings.MinGroundLength} ({loStrat.MinGroundLength.Unit})"
            Me.chkMinGroundGap.Text = $"{Strings.MinGroundGap} ({loStrat.MinGroundGap.Unit})"
        End If
        Me.chkAvoidDeepGrinding.Text = Strings.AvoidDeepGrinding

        'Accessibility names
        Me.txtTotalGround.AccessibilityObject.Name = Me.lblTotalGround.Text


        Me.tbbStrategy.Caption = Strings.GrindingStrategy
        Me.tbbGrinder.Caption = Strings.ApplyGrinder
        Me.tbbLocations.Caption = Strings.Locations
        tbbAutoGrind.Caption = Strings.Recommend
        tbbAddLocation.Caption = Strings.AddLocation
        tbbRemoveLocation.Caption = Strings.RemoveLocation
        tbbToggleLocations.Caption = Strings.ToggleLocations
        tbbLocationsBlanket.Caption = Strings.BlanketGrind
        tbbLocationsRefresh.Caption = Strings.RefreshWarnings
        Me.tsbLongContinuousChart.Text = "Long continuous"
        Me.tsbProfileChart.Text = "Profiles"
        Me.tsbGrindingMap.Text = "Grinding map"
        Me.tsbShortContinuousChart.Text = "Short continuous"
        Me.grpGrinder.Text = Strings.Grinder
        Me.grpRecommended.Text = Strings.RecommendedGrinding
        Chart.UpdateStrings()
    End Sub
#End Region

#Region "private"
    ''' <summary>
    ''' The old view model is unsubscribed before it is replaced, so edits to the previous grinder
    ''' no longer invalidate the results.
    ''' </summary>
    Private Sub AssignGrinder(aGrinder As Grinder)
        If GrinderInputsVM IsNot Nothing Then
            RemoveHandler GrinderInputsVM.PropertyChanged, AddressOf GrinderInputsVM_PropertyChanged
        End If
        GrinderInputsVM = New GrinderVM(aGrinder)
        ucGrinderInputs.DataSource = GrinderInputsVM
        AddHandler GrinderInputsVM.PropertyChanged, AddressOf GrinderInputsVM_PropertyChanged
    End Sub

    Private Sub GrindingChanged()
        ' The results are cleared first and then revalidated against the current strategy.
        moAnalysis.ClearAGAnalysis()
        moAnalysis.ValidateGrinding()
    End Sub

    ''' <summary>
    ''' Recomputes the total, redraws the location markers on the chart within the stored Y range,
    ''' and updates the map only while the control is visible.
    ''' </summary>
    Friend Sub RefreshLocations()
        UpdateTotalGround()
        Dim loProfile = moAnalysis.SelectedProfiles(0).Expand(moAnalysis.FilesReadOnly)
        Charts.DrawGrindingLocations(Chart.Chart, loProfile.File, loProfile.Section, moAnalysis.SelectedGrindingStrategy.GrindingLocations,
                              Me._ChartDataMinY, Me._ChartDataMaxY)
        If Visible AndAlso Wpf.WpfHost.IsAvailable Then
            DrawMap()
        End If
    End Sub

    ''' <summary>
    ''' Redraws the map from scratch. It restores the saved zoom and centre and adds the profile's
    ''' navigation item. It then draws each enabled location as a thick polyline along its route and
    ''' finally the start and stop markers.
    ''' </summary>
    Private Sub DrawMap()
        If Map IsNot Nothing Then
            Map.Metric = ZaldaTix.Common.Workspace.Options.UseMetric
            Dim loProfile = moAnalysis.SelectedProfiles(0).Expand(moAnalysis.FilesReadOnly)

            'Clear all overlays
            Map.ClearOverlays()
            Map.SetView(moAnalysis.MapZoomLevel.GetValue(), moAnalysis.CenterLatitude.GetValue(), moAnalysis.CenterLongitude.GetValue())
            Map.NavigationItems.Clear()

            MapUtils.AddNavigationItem(Map, loProfile.File, loProfile.Section)

            Dim loDataSet As New Telerik.Windows.Controls.Map.ExtendedPropertySet()
            loDataSet.RegisterProperty("start", "start", GetType(String), String.Empty)
            loDataSet.RegisterProperty("stop", "stop", GetType(String), String.Empty)

            Dim loPolyline As Telerik.Windows.Controls.Map.PolylineData
            Dim loFill As New Telerik.Windows.Controls.Map.MapShapeFill()
            loFill.Stroke = Windows.Media.Brushes.SandyBrown
            loFill.StrokeThickness = 6
            For Each loGL In moAnalysis.SelectedGrindingStrategy.GrindingLocations.Where(Function(aoGL) aoGL.Enabled.GetValue())
                loPolyline = New Telerik.Windows.Controls.Map.PolylineData()
                loPolyline.BeginInit()
                loPolyline.Points = New Telerik.Windows.Controls.Map.LocationCollection()
                For Each loPoint As LORDATIX.PointD In loGL.Route
                    ' Route points hold longitude in X and latitude in Y, while Location takes
                    ' latitude first.
                    loPolyline.Points.Add(New Telerik.Windows.Controls.Map.Location(loPoint.Y, loPoint.X))
                Next
                loPolyline.ShapeFill = loFill
                Dim loExtendedData As New Telerik.Windows.Controls.Map.ExtendedData(loDataSet)
                ' The tooltip values are written in invariant culture and fill the {start} and
                ' {stop} placeholders of ToolTipFormat.
                loExtendedData.SetValue("start", ZaldaTix.Reports.Utils.GetLocationValue(loProfile.File, loGL.StartIndex.GetValue()).ToString(Globalization.CultureInfo.InvariantCulture))
                loExtendedData.SetValue("stop", ZaldaTix.Reports.Utils.GetLocationValue(loProfile.File, loGL.StopIndex.GetValue()).ToString(Globalization.CultureInfo.InvariantCulture))
                loPolyline.ExtendedData = loExtendedData
                loPolyline.ToolTipFormat = Strings.LocationStart + " " + Workspace.Project.LocationText + ": {start}" + vbNewLine +
                Strings.LocationStop + " " + Workspace.Project.LocationText + ": {stop}"
                loPolyline.EndInit()
                Map.AddShape(loPolyline)
            Next

            Call MapUtils.DrawStartStop(Map, loProfile.File, loProfile.Section)
        End If
    End Sub

    ''' <summary>
    ''' A new location starts as Forward and enabled with its other values at their defaults. Its
    ''' row is appended and focused so the user can edit it straight away.
    ''' </summary>
    Private Sub AddLocation()
        Dim loGrind As New GrindingLocation
        loGrind.Direction.SetValue(eGrindingDirection.Forward)
        loGrind.Enabled.SetValue(True)
        moAnalysis.SelectedGrindingStrategy.GrindingLocations.Add(loGrind)

        Dim loRow As DataRow = Locations.NewRow
        UpdateRowFromModel(loRow, loGrind)
        Locations.Rows.Add(loRow)
        gvLocations.MoveLast()
    End Sub

    Private Sub RemoveCurrentLocation()
        Dim loRow As DataRow = gvLocations.GetFocusedDataRow()
        ' The row is matched to its model by the Key column. The Remove button is enabled only
        ' while a valid row has focus.
        Dim lsKey As String = CStr(loRow.Item("Key"))
        Locations.Rows.Remove(loRow)
        moAnalysis.SelectedGrindingStrategy.GrindingLocations.Remove(lsKey)
        UpdateTotalGround()
    End Sub


    ''' <summary>
    ''' Recomputes the warnings and rewrites column 5. Rows are matched to locations by position, so
    ''' this relies on the table rows being in the same order as the strategy's collection.
    ''' </summary>
    Private Sub RefreshWarnings()
        moAnalysis.RefreshLocationWarnings()
        Dim aoGL = moAnalysis.SelectedGrindingStrategy.GrindingLocations
        For i As Integer = 0 To aoGL.Count - 1
            If aoGL(i).DeepGrindingWarning.GetValue() Then
                Locations.Rows(i)(5) = Strings.DeepGrinding
            Else
                Locations.Rows(i)(5) = Strings.NotApplicable
            End If
        Next
        RefreshLocations()
    End Sub

    Private Sub ToggleLocations()
        Dim lbEnabled As Boolean
        ' If every location is enabled, all are disabled; otherwise all are enabled. For example,
        ' 3 locations with 2 enabled all become enabled. An empty collection counts as all enabled
        ' and nothing changes.
        If moAnalysis.SelectedGrindingStrategy.GrindingLocations.All(Function(item) item.Enabled.GetValue()) Then
            lbEnabled = False
        Else
            lbEnabled = True
        End If
        For Each loItem As GrindingLocation In moAnalysis.SelectedGrindingStrategy.GrindingLocations
            loItem.Enabled.SetValue(lbEnabled)
        Next
        For Each lvRow As DataRow In Locations.Rows
            lvRow(0) = lbEnabled
        Next
    End Sub

    Private Sub UpdateTotalGround()
        ' The total is computed against the first selected profile's file, and the text box shows
        ' the strategy's resulting length.
        moAnalysis.SelectedGrindingStrategy.UpdateTotalGround(moAnalysis.SelectedProfiles(0).Expand(moAnalysis.FilesReadOnly).File)
        txtTotalGround.Text = moAnalysis.SelectedGrindingStrategy.TotalGrindingLength.ToString()
    End Sub

    ''' <summary>
    ''' Writes one location into a row in the column order LoadLocations expects. BeginEdit and
    ''' EndEdit commit the row as one change.
    ''' </summary>
    Private Sub UpdateRowFromModel(aRow As DataRow, aModel As GrindingLocation)
        Dim loFile As LORDATIX.Profiles.DataFile = Me.moAnalysis.FilesReadOnly(Me.moAnalysis.SelectedProfiles(0).FileKey.GetValue())
        aRow.BeginEdit()
        aRow(0) = aModel.Enabled.GetValue()
        ' Start and stop are shown as mileposts or as distances, following the project's milepost
        ' setting.
        If ZaldaTix.Common.Workspace.Project.UsingMileposts.GetValue Then
            aRow(1) = loFile.Mileposts.GetValue(aModel.StartIndex.GetValue())
            aRow(2) = loFile.Mileposts.GetValue(aModel.StopIndex.GetValue())
        Else
            aRow(1) = loFile.Distance.GetValue(aModel.StartIndex.GetValue())
            aRow(2) = loFile.Distance.GetValue(aModel.StopIndex.GetValue())
        End If
        aRow(3) = New ListItem(Of eGrindingDirection)(aModel.Direction.ToString(), aModel.Direction.GetValue())
        aRow(4) = aModel.HeadHeight.GetValue()
        If aModel.DeepGrindingWarning.GetValue() Then
            aRow(5) = Strings.DeepGrinding
        Else
            aRow(5) = Strings.NotApplicable

        End If
        aRow(6) = aModel.Key
        ' Length is the stop distance minus the start distance in meters or feet. For example, 100
        ' m to 350 m gives 250.
        If moAnalysis.UsingMetric Then
            aRow(7) = loFile.Distance.GetValue(aModel.StopIndex.GetValue(), eUnit.Meters) -
                    loFile.Distance.GetValue(aModel.StartIndex.GetValue(), eUnit.Meters)
        Else
            aRow(7) = loFile.Distance.GetValue(aModel.StopIndex.GetValue(), eUnit.Feet) -
                    loFile.Distance.GetValue(aModel.StartIndex.GetValue(), eUnit.Feet)
        End If
        aRow.EndEdit()
    End Sub

    ''' <summary>
    ''' The chart views draw into the shared chart with the print flag set to False, keep the data's
    ''' Y range for RefreshLocations, reset the axes and swap the map toolstrip for the chart's.
    ''' </summary>
    Private Sub LoadVisualization()
        Select Case SelectedView
            Case View.LongContinuousChart
                Dim loGrinding = New GrindingLongContinuousChart()
                loGrinding.Draw(Chart.Chart, False, moAnalysis, Workspace.Project.CreateUnitInfo())
                _ChartDataMaxY = loGrinding.DataMaxY
                _ChartDataMinY = loGrinding.DataMinY
                Chart.UpdateDefaultAxisRanges(True)
                Chart.BringToFront()
                If Map IsNot Nothing Then
                    tspVisualization.Controls.Remove(Map.tsMap)
                End If
                tspVisualization.Join(Chart.tsChart, tsVisualization.Right, 0)
            Case View.ProfileChart
                Dim loGrinding = New GrindingProfileChart()
                loGrinding.Draw(moAnalysis, Chart.Chart, False)
                _ChartDataMaxY = loGrinding.DataMaxY
                _ChartDataMinY = loGrinding.DataMinY
                Chart.UpdateDefaultAxisRanges(True)
                Chart.BringToFront()
                If Map IsNot Nothing Then
                    tspVisualization.Controls.Remove(Map.tsMap)
                End If
                tspVisualization.Join(Chart.tsChart, tsVisualization.Right, 0)
            Case View.GrindingMap
                ' The map is brought forward only while the control is visible.
                If Visible Then
                    Map.BringToFront()
                    tspVisualization.Controls.Remove(Chart.tsChart)
                    tspVisualization.Join(Map.tsMap, tsVisualization.Right, 0)
                End If
            Case View.ShortContinuousChart
                Dim loGrinding = New GrindingShortContinuousChart()
                loGrinding.Draw(Chart.Chart, False, moAnalysis, Workspace.Project.CreateUnitInfo())
                _ChartDataMaxY = loGrinding.DataMaxY
                _ChartDataMinY = loGrinding.DataMinY
                Chart.UpdateDefaultAxisRanges(True)
                Chart.BringToFront()
                If Map IsNot Nothing Then
                    tspVisualization.Controls.Remove(Map.tsMap)
                End If
                tspVisualization.Join(Chart.tsChart, tsVisualization.Right, 0)
        End Select
    End Sub

#End Region

End Class
