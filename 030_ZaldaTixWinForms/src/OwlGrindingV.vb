' Runs the grinding page of the OWL analysis. The page has a grid of grinding locations, the
' settings and grinder of the selected grinding strategy, and a chart that shows either the
' profile or the WIM results with the locations drawn over them. UpdateData takes the OWL analysis
' from the workspace project, fills the controls from the selected strategy, rebuilds the
' Locations table and picks a chart view. While it loads, Ready is false so the change handlers do
' not write back. User edits go the other way: grid cells, settings and ribbon actions write into
' the selected strategy, and several of them call ClearAGAnalysis. Ribbon items are created in the
' constructor, placed by Initialize and shown or hidden with the control; the strategy and grinder
' menus are rebuilt each time they open and emptied when they close.
Imports LORDATIX.UI.Win
Imports System.ComponentModel
Imports ZaldaTix.Common
Imports ZaldaTix.Common.Analyses
Imports ZaldaTix.Common.Analyses.Grinding
Imports ZaldaTix.Common.Analyses.OWL
Imports ZaldaTix.Languages
Imports ZaldaTix.Reports
Imports ZaldaTix.Reports.Analyses.OWL
Imports ZaldaTix.Wpf
Imports LORDATIX.Profiles
Imports LORDATIX.Units
Imports ZaldaTix.Common.Formatters.Common

Partial Friend NotInheritable Class OwlGrindingV
    Inherits IContentControl

    ''' <summary>
    ''' The OWL analysis shown here. UpdateData fetches it again from the workspace project and
    ''' ClearData sets it to Nothing. The handlers read its SelectedGrindingStrategy and its first
    ''' selected profile, so they rely on UpdateData having run.
    ''' </summary>
    Private Property moAnalysis As ZaldaTix.Common.Analyses.OWL.Analysis
    ''' <summary>
    ''' Grid data source with one row per grinding location of the selected strategy. By index the
    ''' columns are: enabled, start, stop, direction, head height, warning text, hidden key and
    ''' ground length, matching the order in which UpdateRowFromModel fills them.
    ''' </summary>
    Private Property Locations As DataTable

    ''' <summary>
    ''' View model bound to the grinder input control. AssignGrinder replaces it whenever a grinder
    ''' is loaded or applied.
    ''' </summary>
    Private Property GrinderInputsVM As GrinderVM
    ''' <summary>
    ''' Y range reported by the chart generator during the last LoadVisualization. It is kept so
    ''' RefreshLocations can redraw the location overlay without redrawing the whole chart; before
    ''' any chart is drawn both values are 0.
    ''' </summary>
    Private _ChartDataMinY As Double
    Private _ChartDataMaxY As Double

    ''' <summary>
    ''' Chart shown in the visualization panel. Undefined means neither chart has data, and the
    ''' chart is cleared.
    ''' </summary>
    Private Enum View
        Undefined
        ProfileChart
        WimChart
    End Enum

    ''' <summary>
    ''' Numeric editors used by the grid: the first is shared by the start and stop columns, the
    ''' second serves the head height column. UpdateData sets their edit masks.
    ''' </summary>
    Private ReadOnly txtGrindingLocation As DevExpress.XtraEditors.Repository.RepositoryItemTextEdit
    Private ReadOnly txtHeadHeight As DevExpress.XtraEditors.Repository.RepositoryItemTextEdit

    Private _SelectedView As View

    ''' <summary>
    ''' The setter keeps both toolbar buttons' checked state in line with the view and redraws the
    ''' chart. It does this only when the value actually changes, so assigning the current view
    ''' again does not redraw.
    ''' </summary>
    Private Property SelectedView As View
        Get
            Return _SelectedView
        End Get
        Set(value As View)
            If _SelectedView <> value Then
                _SelectedView = value
                tsbProfileChart.Checked = (value = View.ProfileChart)
                tsbWimChart.Checked = (value = View.WimChart)
                LoadVisualization()
            End If
        End Set
    End Property

    ''' <summary>
    ''' Answers the chart's print request by drawing the current view into the chart passed in, with
    ''' True as the last argument, instead of into the on-screen chart. When no view is selected
    ''' nothing is drawn. Show attaches this handler and Hide detaches it.
    ''' </summary>
    Private Sub chartLocations_DrawChartForPrinting(aoChart As ChartEx)
        Select Case SelectedView
            Case View.ProfileChart
                Dim loGenerator = New GrindingProfileChart
                loGenerator.Draw(moAnalysis, aoChart, True)
            Case View.WimChart
                Dim loGenerator = New GrindingWimChart
                loGenerator.Draw(moAnalysis, aoChart, True)
        End Select
    End Sub

    ''' <summary>
    ''' Posting the editor as soon as the checkbox changes pushes the value into the row at once, so
    ''' gvLocations_CellValueChanged runs without the user leaving the cell. The Ready guard skips
    ''' this while LoadLocations rebuilds the grid.
    ''' </summary>
    Private Sub chkEnabled_EditValueChanged(sender As Object, e As EventArgs) Handles chkEnabled.EditValueChanged
        If Ready Then
            gvLocations.PostEditor()
        End If
    End Sub

    ''' <summary>
    ''' Same immediate post as the enabled checkbox, so a new direction is stored as soon as it is
    ''' picked.
    ''' </summary>
    Private Sub ddDirection_EditValueChanged(sender As Object, e As EventArgs) Handles ddDirection.EditValueChanged
        If Ready Then
            gvLocations.PostEditor()
        End If
    End Sub

    Private Sub gvLocations_CellValueChanged(sender As Object, e As DevExpress.XtraGrid.Views.Base.CellValueChangedEventArgs)
        If Ready Then
            ' The edited row goes back into the location its hidden key names, and the row then
            ' shows the snapped values.
            Dim loRow = gvLocations.GetFocusedDataRow
            Dim loLocation = moAnalysis.SelectedGrindingStrategy.GrindingLocations.Item(CStr(loRow.Item(6)))
            ' Start and stop are read against the file of the first selected profile.
            ' UpdateRowFromModel uses the same file to turn indices back into distances.
            Dim loFile = moAnalysis.FilesReadOnly(moAnalysis.SelectedProfiles.Item(0).FileKey.GetValue)
            Utils.ReadGrindingLocationRow(loRow, loLocation, loFile)
            ' Ready is cleared while the row is rewritten from the model, so the handlers guarded
            ' by it ignore the changes this causes.
            Ready = False
            UpdateRowFromModel(loRow, loLocation)
            Ready = True
            ' Any location edit makes the AG analysis stale. RefreshLocations then recomputes the
            ' total and redraws the location overlay.
            moAnalysis.ClearAGAnalysis()
            RefreshLocations()
        End If
    End Sub

    ''' <summary>
    ''' After the user sorts, the first sorted column is resized to fit its content. If no column is
    ''' sorted, nothing changes.
    ''' </summary>
    Private Sub gvLocations_EndSorting(sender As Object, e As EventArgs)
        If gvLocations.SortedColumns.Count > 0 Then
            gvLocations.SortedColumns.Item(0).BestFit()
        End If
    End Sub

    ''' <summary>
    ''' Toggle only needs at least one row. Remove also needs a focused row handle other than
    ''' Integer.MinValue, because RemoveCurrentLocation acts on the focused row.
    ''' </summary>
    Private Sub gvLocations_FocusedRowChanged(sender As Object, e As DevExpress.XtraGrid.Views.Base.FocusedRowChangedEventArgs)
        Dim loHasRow = (gvLocations.RowCount > 0)
        tbbToggleLocations.Enabled = loHasRow
        If loHasRow AndAlso e.FocusedRowHandle <> Integer.MinValue Then
            tbbRemoveLocation.Enabled = True
        Else
            tbbRemoveLocation.Enabled = False
        End If
    End Sub

    ''' <summary>
    ''' Chart control that the constructor creates and docks into the visualization panel. All
    ''' drawing, clearing and printing goes through it.
    ''' </summary>
    Private Property Chart As ucChart
    ''' <summary>
    ''' Ribbon items built in code by the constructor. Initialize places them into a ribbon group,
    ''' and Show and Hide switch their visibility together with this control.
    ''' </summary>
    Private ReadOnly tbbAutoGrind As DevExpress.XtraBars.BarButtonItem
    Private ReadOnly tbbStrategy As DevExpress.XtraBars.BarSubItem
    Private ReadOnly tbbGrinder As DevExpress.XtraBars.BarSubItem
    Private ReadOnly tbbLocations As DevExpress.XtraBars.BarSubItem
    Private ReadOnly tbbAddLocation As DevExpress.XtraBars.BarButtonItem
    Private ReadOnly tbbRemoveLocation As DevExpress.XtraBars.BarButtonItem
    Private ReadOnly tbbToggleLocations As DevExpress.XtraBars.BarButtonItem
    Private ReadOnly tbbLocationsBlanket As DevExpress.XtraBars.BarButtonItem
    Private ReadOnly tbbLocationsRefresh As DevExpress.XtraBars.BarButtonItem

#Region " Action Methods "

    ''' <summary>
    ''' The clicked item's Description holds the strategy key. FinishEditing runs first so that a
    ''' grid edit still open is committed into the old strategy before the selection changes.
    ''' UpdateData then reloads the whole page for the new strategy.
    ''' </summary>
    Private Sub StrategyItemApply_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs)
        FinishEditing()
        moAnalysis.SelectedGrindingStrategy = moAnalysis.GrindingStrategies.Item(e.Item.Description)
        moAnalysis.ClearAGAnalysis()
        UpdateData()
    End Sub

    ''' <summary>
    ''' The clicked button sits under a strategy submenu, so the owner item's Caption gives the name
    ''' for the prompt and its Description gives the key to remove. Answering No leaves everything
    ''' unchanged.
    ''' </summary>
    Private Sub StrategyItemDelete_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs)
        Dim lsMessage = Strings.StrategyDeleteConfirm & " '" & e.Link.OwnerItem.Caption & "'?"
        If WindowsUtils.ShowMessageBox(Me, lsMessage, Strings.ZaldaTix, MessageBoxButtons.YesNo, MessageBoxIcon.Exclamation) = DialogResult.Yes Then
            moAnalysis.GrindingStrategies.Remove(e.Link.OwnerItem.Description)
            UpdateData()
        End If
    End Sub

    ''' <summary>
    ''' The prompt starts with the current name. Input that is empty after trimming keeps the old
    ''' name. The menu is rebuilt on every open by tbbStrategy_GetItemData, so the new name shows
    ''' the next time the menu opens.
    ''' </summary>
    Private Sub tbbStrategyManageRename_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs)
        Dim loStrategy = moAnalysis.GrindingStrategies.Item(e.Item.Description)
        Dim lsName As String
        Using loForm As New InputDialog
            lsName = loForm.InputBox(ParentForm, "", Strings.ZaldaTix, loStrategy.Name.GetValue).Trim
        End Using

        If lsName.Length > 0 Then
            loStrategy.Name.SetValue(lsName)
        End If
    End Sub

    ''' <summary>
    ''' The menu items are created anew on every open, so on close each linked item is removed from
    ''' the bar manager, going from the last link down to the first. Without this, every opening
    ''' would add another full set of items.
    ''' </summary>
    Private Sub tbbStrategy_CloseUp(sender As Object, e As EventArgs)
        Dim liIndex As Integer
        For liIndex = tbbStrategy.ItemLinks.Count - 1 To 0 Step -1
            tbbStrategy.Manager.Items.Remove(tbbStrategy.ItemLinks(liIndex).Item)
        Next
    End Sub

    ''' <summary>
    ''' A name that is empty after trimming cancels the action. Otherwise the analysis adds a new
    ''' strategy, it receives the name and it becomes the selected strategy before the page reloads.
    ''' </summary>
    Private Sub StrategyNew_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs)
        Dim lsName As String
        Using loForm As New InputDialog
            lsName = loForm.InputBox(ParentForm, "Create a new strategy using the default template values.", Strings.ZaldaTix, "").Trim
        End Using

        If lsName?.Length > 0 Then
            FinishEditing()
            Dim loStrategy = moAnalysis.AddNewStrategy
            loStrategy.Name.SetValue(lsName)
            moAnalysis.SelectedGrindingStrategy = loStrategy
            UpdateData()
        End If
    End Sub

    ''' <summary>
    ''' Copies the selected strategy into a new GrindingStrategy, with False passed to CopyTo, then
    ''' names the copy, adds it and selects it. FinishEditing runs first so the copy includes any
    ''' grid edit that is still open. A blank name cancels.
    ''' </summary>
    Private Sub StrategySave_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs)
        Dim lsName As String
        Using loForm As New InputDialog
            lsName = loForm.InputBox(ParentForm, "Save current values to a new strategy.", Strings.ZaldaTix, "").Trim
        End Using

        If lsName?.Length > 0 Then
            FinishEditing()
            Dim loStrategy As New GrindingStrategy
            moAnalysis.SelectedGrindingStrategy.CopyTo(loStrategy, False)
            loStrategy.Name.SetValue(lsName)
            moAnalysis.GrindingStrategies.Add(loStrategy)
            moAnalysis.SelectedGrindingStrategy = loStrategy
            UpdateData()
        End If
    End Sub

    ''' <summary>
    ''' Builds the strategy menu each time it opens. Only strategies whose FileKey equals the file
    ''' of the first selected profile are listed, sorted by name. Each gets a submenu with Apply,
    ''' Rename and Delete, and each button carries the strategy key in Description. The current
    ''' strategy is shown in bold and its Apply is disabled. New and Save are added after the list.
    ''' </summary>
    Private Sub tbbStrategy_GetItemData(sender As Object, e As EventArgs)
        Dim lsKey = moAnalysis.SelectedProfiles.Item(0).FileKey.GetValue
        Dim loSub As DevExpress.XtraBars.BarSubItem
        Dim loButton As DevExpress.XtraBars.BarButtonItem
        Dim lsCurrentStrategy = moAnalysis.SelectedGrindingStrategy.Key
        For Each loStrategy In moAnalysis.GrindingStrategies.OrderBy(
            Function(item)
                Return item.Name.GetValue
            End Function)
            If loStrategy.FileKey.GetValue = lsKey Then
                loSub = New DevExpress.XtraBars.BarSubItem()
                loSub.Caption = loStrategy.Name.GetValue
                loSub.Description = loStrategy.Key
                tbbStrategy.ItemLinks.Add(loSub)

                loButton = New DevExpress.XtraBars.BarButtonItem()
                loButton.Caption = Strings.Apply
                loButton.Description = loStrategy.Key
                AddHandler loButton.ItemClick, AddressOf Me.StrategyItemApply_ItemClick
                loSub.ItemLinks.Add(loButton)

                If loStrategy.Key = lsCurrentStrategy Then
                    loSub.Appearance.Font = New Drawing.Font(loSub.Font, FontStyle.Bold)
                    loButton.Enabled = False
                End If

                loButton = New DevExpress.XtraBars.BarButtonItem()
                loButton.Caption = Strings.Rename
                loButton.Description = loStrategy.Key
                AddHandler loButton.ItemClick, AddressOf Me.tbbStrategyManageRename_ItemClick
                loSub.ItemLinks.Add(loButton)

                loButton = New DevExpress.XtraBars.BarButtonItem()
                loButton.Caption = Strings.Delete
                loButton.Description = loStrategy.Key
                AddHandler loButton.ItemClick, AddressOf Me.StrategyItemDelete_ItemClick
                loSub.ItemLinks.Add(loButton)
            End If
        Next

        loButton = New DevExpress.XtraBars.BarButtonItem()
        loButton.Caption = Strings.NewGrindingStrategy
        tbbStrategy.ItemLinks.Add(loButton)
        ' BeginGroup draws a separator between the strategy list and the New and Save commands.
        ' The link exists only after the Add above, so this line must stay after it.
        loButton.Links.Item(0).BeginGroup = True
        AddHandler loButton.ItemClick, AddressOf Me.StrategyNew_ItemClick

        loButton = New DevExpress.XtraBars.BarButtonItem()
        loButton.Caption = "Save..."
        tbbStrategy.ItemLinks.Add(loButton)
        AddHandler loButton.ItemClick, AddressOf Me.StrategySave_ItemClick
    End Sub

    ''' <summary>
    ''' Empties the grinder menu on close for the same reason as the strategy menu:
    ''' tbbGrinder_GetItemData adds every grinder again on each open.
    ''' </summary>
    Private Sub tbbGrinder_CloseUp(sender As Object, e As EventArgs)
        Dim liIndex As Integer
        For liIndex = tbbGrinder.ItemLinks.Count - 1 To 0 Step -1
            tbbGrinder.Manager.Items.Remove(tbbGrinder.ItemLinks(liIndex).Item)
        Next
    End Sub

    ''' <summary>
    ''' Each custom grinder from the workspace options becomes one caption-only button, sorted by
    ''' name, with the grinder key stored in Tag so GrinderApply_ItemClick can find it.
    ''' </summary>
    Private Sub tbbGrinder_GetItemData(sender As Object, e As EventArgs)
        ' Add the custom grinders.
        Dim loButton As DevExpress.XtraBars.BarButtonItem
        For Each loGrinder In Workspace.Options.CustomGrinders.OrderBy(
            Function(item)
                Return item.Name.GetValue
            End Function)
            loButton = New DevExpress.XtraBars.BarButtonItem()
            loButton.PaintStyle = DevExpress.XtraBars.BarItemPaintStyle.Caption
            loButton.Caption = loGrinder.Name.GetValue
            loButton.Tag = loGrinder.Key
            AddHandler loButton.ItemClick, AddressOf Me.GrinderApply_ItemClick
            tbbGrinder.ItemLinks.Add(loButton)
        Next
    End Sub

    ''' <summary>
    ''' Copies the chosen grinder's values into the selected strategy's existing Grinder object,
    ''' passing True to CopyTo. AssignGrinder then rebinds the input control to that object so it
    ''' shows the new values. SingleOrDefault expects exactly one grinder per key.
    ''' </summary>
    Private Sub GrinderApply_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs)
        Dim loGrinder = Workspace.Options.CustomGrinders.SingleOrDefault(Function(item) item.Key = CStr(e.Item.Tag))
        loGrinder.CopyTo(moAnalysis.SelectedGrindingStrategy.Grinder, True)
        AssignGrinder(moAnalysis.SelectedGrindingStrategy.Grinder)

        moAnalysis.ClearAGAnalysis()
        moAnalysis.ValidateGrinding()
    End Sub

    ''' <summary>
    ''' Any grinder input change made through the bound control makes the AG analysis stale.
    ''' </summary>
    Private Sub GrinderInputsVM_PropertyChanged(sender As Object, e As PropertyChangedEventArgs)
        moAnalysis.ClearAGAnalysis()
    End Sub

    ''' <summary>
    ''' After all locations are flipped, the total and overlay are redrawn, then the AG analysis is
    ''' cleared and grinding validated again.
    ''' </summary>
    Private Sub tbbToggleLocations_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs)
        ToggleLocations()
        RefreshLocations()
        moAnalysis.ClearAGAnalysis()
        moAnalysis.ValidateGrinding()
    End Sub

    Private Sub tbbRemoveLocation_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs)
        RemoveCurrentLocation()
    End Sub

    Private Sub tbbAddLocation_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs)
        AddLocation()
    End Sub

    Private Sub tbbLocationsRefresh_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs)
        RefreshWarnings()
    End Sub

    ''' <summary>
    ''' A blanket grind changes the strategy's set of locations. For that reason the table is
    ''' rebuilt from the model rather than updated row by row.
    ''' </summary>
    Private Sub tbbLocationsBlanket_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs)
        moAnalysis.ApplyBlanketGrind(moAnalysis.FilesReadOnly, moAnalysis.UnitInfo)

        moAnalysis.ClearAGAnalysis()
        LoadLocations()
        RefreshLocations()
    End Sub

#End Region

    ''' <summary>
    ''' The splitter is placed just below the recommended-grinding group. An empty table is bound so
    ''' the grid has a source before UpdateData loads real rows. The direction dropdown gets all six
    ''' directions as ListItem pairs of a localized caption and an enum value, the same type
    ''' UpdateRowFromModel stores in column 3.
    ''' </summary>
    Private Sub OwlGrindingV_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        SplitContainer1.SplitterDistance = grpRecommended.Bottom + 4

        Locations = New DataTable
        Locations.Locale = Globalization.CultureInfo.CurrentCulture
        grdLocations.DataSource = Locations

        ddDirection.Items.Add(New ListItem(Of eGrindingDirection)(Strings.Forward, eGrindingDirection.Forward))
        ddDirection.Items.Add(New ListItem(Of eGrindingDirection)(Strings.ForwardForward, eGrindingDirection.ForwardForward))
        ddDirection.Items.Add(New ListItem(Of eGrindingDirection)(Strings.ForwardReverse, eGrindingDirection.ForwardReverse))
        ddDirection.Items.Add(New ListItem(Of eGrindingDirection)(Strings.Reverse, eGrindingDirection.Reverse))
        ddDirection.Items.Add(New ListItem(Of eGrindingDirection)(Strings.ReverseForward, eGrindingDirection.ReverseForward))
        ddDirection.Items.Add(New ListItem(Of eGrindingDirection)(Strings.ReverseReverse, eGrindingDirection.ReverseReverse))
    End Sub

    ''' <summary>
    ''' Text that does not parse leaves the stored depth unchanged, but the AG analysis is cleared
    ''' either way.
    ''' </summary>
    Private Sub txtMaxGrindingDepth_TextChanged(sender As Object, e As EventArgs) Handles txtMaxGrindingDepth.TextChanged
        If Ready Then
            Dim lfMaxGrindingDepth As Single
            If Single.TryParse(txtMaxGrindingDepth.Text, lfMaxGrindingDepth) Then
                moAnalysis.SelectedGrindingStrategy.MaxGrindingDepth.SetValue(lfMaxGrindingDepth)
            End If

            moAnalysis.ClearAGAnalysis()
        End If
    End Sub

    ''' <summary>
    ''' Stores only text that parses, and nothing while Ready is false, for example while UpdateData
    ''' fills this box from the strategy.
    ''' </summary>
    Private Sub txtMinGroundLength_TextChanged(sender As Object, e As EventArgs)
        Dim lfMinGroundLength As Single
        If Ready AndAlso Single.TryParse(txtMinGroundLength.Text, lfMinGroundLength) Then
            moAnalysis.SelectedGrindingStrategy.MinGroundLength.SetValue(lfMinGroundLength)
        End If
    End Sub

    Private Sub txtMinGroundGap_TextChanged(sender As Object, e As EventArgs)
        Dim lfMinGroundGap As Single
        If Ready AndAlso Single.TryParse(txtMinGroundGap.Text, lfMinGroundGap) Then
            moAnalysis.SelectedGrindingStrategy.MinGroundGap.SetValue(lfMinGroundGap)
        End If
    End Sub

    ''' <summary>
    ''' Stores the checkbox state in the strategy only when the user changed it, not while
    ''' UpdateData is loading.
    ''' </summary>
    Private Sub chkAvoidDeepGrinding_CheckedChanged(sender As Object, e As EventArgs)
        If Ready Then
            moAnalysis.SelectedGrindingStrategy.AvoidDeepGrinding.SetValue(chkAvoidDeepGrinding.Checked)
        End If
    End Sub

    ''' <summary>
    ''' Enables the gap text box to match the checkbox and stores whether the minimum gap applies.
    ''' UpdateData repeats the Enabled sync itself, because this handler is muted while it loads.
    ''' </summary>
    Private Sub chkMinGroundGap_CheckedChanged(sender As Object, e As EventArgs)
        If Ready Then
            txtMinGroundGap.Enabled = chkMinGroundGap.Checked
            moAnalysis.SelectedGrindingStrategy.UseMinGroundGap.SetValue(chkMinGroundGap.Checked)
        End If
    End Sub

    ''' <summary>
    ''' Same pattern as the gap checkbox, for the minimum ground length.
    ''' </summary>
    Private Sub chkMinGroundLength_CheckedChanged(sender As Object, e As EventArgs)
        If Ready Then
            txtMinGroundLength.Enabled = chkMinGroundLength.Checked
            moAnalysis.SelectedGrindingStrategy.UseMinGroundLength.SetValue(chkMinGroundLength.Checked)
        End If
    End Sub

    ''' <summary>
    ''' Checks only the clicked button in the visualization strip, then lets the SelectedView setter
    ''' redraw. Clicking the view already shown does nothing.
    ''' </summary>
    Private Sub tsbProfileChart_Click(sender As Object, e As EventArgs)
        If SelectedView <> View.ProfileChart Then
            For Each item As ToolStripButton In tsVisualization.Items
                If item Is sender Then
                    item.Checked = True
                Else
                    item.Checked = False
                End If
            Next
            SelectedView = View.ProfileChart
        End If
    End Sub

    Private Sub tsbWinChart_Click(sender As Object, e As EventArgs)
        If SelectedView <> View.WimChart Then
            For Each item As ToolStripButton In tsVisualization.Items
                If item Is sender Then
                    item.Checked = True
                Else
                    item.Checked = False
                End If
            Next
            SelectedView = View.WimChart
        End If
    End Sub

    Friend Sub New()

        ' This call is required by the Windows Form Designer.
        InitializeComponent()
        ' The chart is created only after InitializeComponent, because the visualization panel it
        ' docks into must already exist.
        Chart = New ucChart()
        Chart.Dock = DockStyle.Fill
        pnlVisualization.Controls.Add(Chart)

        ' Add any initialization after the InitializeComponent() call.

        AddHandler chkAvoidDeepGrinding.CheckedChanged, AddressOf Me.chkAvoidDeepGrinding_CheckedChanged
        AddHandler chkMinGroundGap.CheckedChanged, AddressOf Me.chkMinGroundGap_CheckedChanged
        AddHandler chkMinGroundLength.CheckedChanged, AddressOf Me.chkMinGroundLength_CheckedChanged
        AddHandler txtMinGroundGap.TextChanged, AddressOf Me.txtMinGroundGap_TextChanged
        AddHandler txtMinGroundLength.TextChanged, AddressOf Me.txtMinGroundLength_TextChanged

        ' Sorting is allowed on the grid, but it only reorders the view; the Locations rows keep
        ' the model's order, which RefreshWarnings relies on.
        gvLocations.OptionsCustomization.AllowSort = True
        AddHandler gvLocations.FocusedRowChanged, AddressOf Me.gvLocations_FocusedRowChanged
        AddHandler gvLocations.EndSorting, AddressOf Me.gvLocations_EndSorting

        ' Null input is not allowed and the numeric mask also formats the display. The mask
        ' pattern itself is set per distance unit in UpdateData.
        txtGrindingLocation = New DevExpress.XtraEditors.Repository.RepositoryItemTextEdit()
        txtGrindingLocation.AllowNullInput = DevExpress.Utils.DefaultBoolean.False
        txtGrindingLocation.Mask.MaskType = DevExpress.XtraEditors.Mask.MaskType.Numeric
        txtGrindingLocation.Mask.UseMaskAsDisplayFormat = True

        txtHeadHeight = New DevExpress.XtraEditors.Repository.RepositoryItemTextEdit()
        txtHeadHeight.AllowNullInput = DevExpress.Utils.DefaultBoolean.False
        txtHeadHeight.Mask.MaskType = DevExpress.XtraEditors.Mask.MaskType.Numeric
        txtHeadHeight.Mask.UseMaskAsDisplayFormat = True

        ' The ribbon items are created here but are not in any ribbon until Initialize adds them.
        tbbAutoGrind = New DevExpress.XtraBars.BarButtonItem()
        tbbAutoGrind.RibbonStyle = DevExpress.XtraBars.Ribbon.RibbonItemStyles.SmallWithText
        AddHandler tbbAutoGrind.ItemClick, AddressOf Me.tbbAutoGrind_ItemClick

        tbbLocationsBlanket = New DevExpress.XtraBars.BarButtonItem()
        tbbLocationsBlanket.RibbonStyle = DevExpress.XtraBars.Ribbon.RibbonItemStyles.SmallWithText
        AddHandler tbbLocationsBlanket.ItemClick, AddressOf Me.tbbLocationsBlanket_ItemClick

        tbbStrategy = New DevExpress.XtraBars.BarSubItem()
        tbbStrategy.RibbonStyle = DevExpress.XtraBars.Ribbon.RibbonItemStyles.SmallWithText
        AddHandler tbbStrategy.CloseUp, AddressOf Me.tbbStrategy_CloseUp
        AddHandler tbbStrategy.GetItemData, AddressOf Me.tbbStrategy_GetItemData

        tbbGrinder = New DevExpress.XtraBars.BarSubItem()
        tbbGrinder.RibbonStyle = DevExpress.XtraBars.Ribbon.RibbonItemStyles.SmallWithText
        AddHandler tbbGrinder.CloseUp, AddressOf Me.tbbGrinder_CloseUp
        AddHandler tbbGrinder.GetItemData, AddressOf Me.tbbGrinder_GetItemData

        tbbLocations = New DevExpress.XtraBars.BarSubItem()
        tbbLocations.RibbonStyle = DevExpress.XtraBars.Ribbon.RibbonItemStyles.SmallWithText

        tbbAddLocation = New DevExpress.XtraBars.BarButtonItem()
        AddHandler tbbAddLocation.ItemClick, AddressOf Me.tbbAddLocation_ItemClick

        tbbRemoveLocation = New DevExpress.XtraBars.BarButtonItem()
        AddHandler tbbRemoveLocation.ItemClick, AddressOf Me.tbbRemoveLocation_ItemClick

        tbbToggleLocations = New DevExpress.XtraBars.BarButtonItem()
        AddHandler tbbToggleLocations.ItemClick, AddressOf Me.tbbToggleLocations_ItemClick

        tbbLocationsRefresh = New DevExpress.XtraBars.BarButtonItem()
        AddHandler tbbLocationsRefresh.ItemClick, AddressOf Me.tbbLocationsRefresh_ItemClick

        AddHandler tsbProfileChart.Click, AddressOf tsbProfileChart_Click
        AddHandler tsbWimChart.Click, AddressOf tsbWinChart_Click

        AddHandler gvLocations.CellValueChanged, AddressOf Me.gvLocations_CellValueChanged

    End Sub

    Public Overrides Sub Show()
        ' Makes the page's ribbon items visible and attaches the print handler. Hide undoes both,
        ' so print requests reach only the visible page, as long as Show and Hide alternate.
        tbbAutoGrind.Visibility = DevExpress.XtraBars.BarItemVisibility.Always
        tbbLocationsBlanket.Visibility = DevExpress.XtraBars.BarItemVisibility.Always
        tbbStrategy.Visibility = DevExpress.XtraBars.BarItemVisibility.Always
        tbbGrinder.Visibility = DevExpress.XtraBars.BarItemVisibility.Always
        tbbLocations.Visibility = DevExpress.XtraBars.BarItemVisibility.Always

        AddHandler Chart.DrawChartForPrinting, AddressOf Me.chartLocations_DrawChartForPrinting

        Me.Visible = True
    End Sub

    Public Overrides Sub Hide()
        ' Hides the control first, then its ribbon items, and detaches the print handler that Show
        ' attached.
        Me.Visible = False

        tbbAutoGrind.Visibility = DevExpress.XtraBars.BarItemVisibility.Never
        tbbLocationsBlanket.Visibility = DevExpress.XtraBars.BarItemVisibility.Never
        tbbStrategy.Visibility = DevExpress.XtraBars.BarItemVisibility.Never
        tbbGrinder.Visibility = DevExpress.XtraBars.BarItemVisibility.Never
        tbbLocations.Visibility = DevExpress.XtraBars.BarItemVisibility.Never

        RemoveHandler Chart.DrawChartForPrinting, AddressOf Me.chartLocations_DrawChartForPrinting
    End Sub

    ''' <summary>
    ''' This will check all of the data inputs on the current view to ensure a value was entered but hasn't had focus lost yet.
    ''' To be called from methods that get values without the controls triggering a validation.
    ''' </summary>
    Friend Sub FinishEditing()
        ' Committing the open editor raises CellValueChanged, which writes the value into the
        ' selected strategy before the caller goes on.
        If grdLocations.ContainsFocus Then
            gvLocations.CloseEditor()
        End If
    End Sub

    ''' <summary>
    ''' Rebuilds the Locations table and the grid columns from the model. Where still in range, it
    ''' restores the scroll position, focused row and focused column. Ready stays false during the
    ''' rebuild so editor events do not write back, and the old table is disposed before its
    ''' replacement is bound.
    ''' </summary>
    Private Sub LoadLocations()
        Dim liRowIndex = gvLocations.TopRowIndex
        Dim liCurrentRow As Integer = gvLocations.FocusedRowHandle
        Dim liCurrentColumn As Integer = -1
        If gvLocations.FocusedColumn IsNot Nothing Then
            liCurrentColumn = gvLocations.FocusedColumn.AbsoluteIndex
        End If

        Ready = False

        gvLocations.BeginUpdate()
        If Locations IsNot Nothing Then Locations.Dispose()
        Locations = OWLGenerator.CreateGrindingLocationsTable(moAnalysis, True)
        grdLocations.DataSource = Locations
        gvLocations.PopulateColumns()
        grdLocations.UpdateColumnFormats()

        ' Count is used as a Boolean here, so any non-zero count passes. The total is shown only
        ' once the analysis has been run.
        If moAnalysis.SelectedProfiles.Count Then
            If moAnalysis.Analyzed Then
                UpdateTotalGround()
            End If
        End If

        ' Editors are assigned by column index in the table's layout. The warning column (5) and
        ' length column (7) are read-only. The key column (6) is hidden but kept, because the edit
        ' and remove handlers look up locations by it.
        gvLocations.Columns(0).ColumnEdit = chkEnabled
        gvLocations.Columns(1).ColumnEdit = txtGrindingLocation
        gvLocations.Columns(2).ColumnEdit = txtGrindingLocation
        gvLocations.Columns(3).ColumnEdit = ddDirection
        gvLocations.Columns(4).ColumnEdit = txtHeadHeight

        gvLocations.Columns.Item(5).OptionsColumn.AllowEdit = False
        gvLocations.Columns.Item(5).OptionsColumn.ReadOnly = True

        gvLocations.Columns.Item(6).Visible = False

        gvLocations.Columns(7).AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Far
        gvLocations.Columns.Item(7).OptionsColumn.AllowEdit = False
        gvLocations.Columns.Item(7).OptionsColumn.ReadOnly = True

        ' Try to preserve the following user choices, but ensure they are still valid with the new data.
        If liRowIndex < gvLocations.RowCount Then
            gvLocations.TopRowIndex = liRowIndex
        End If
        If liCurrentRow < gvLocations.RowCount Then
            gvLocations.FocusedRowHandle = liCurrentRow
        End If
        If liCurrentColumn <> -1 Then
            gvLocations.FocusedColumn = gvLocations.Columns(liCurrentColumn)
        End If
        gvLocations.EndUpdate()
        gvLocations.BestFitColumns()
        Ready = True
    End Sub

    Public Overrides Sub ClearData()
        ' Drops the table and the analysis reference, and unbinds the grid so it does not keep
        ' showing a disposed table.
        If Locations IsNot Nothing Then Locations.Dispose()
        Locations = Nothing
        moAnalysis = Nothing

        If Chart IsNot Nothing Then Chart.Clear()
        grdLocations.DataSource = Nothing
    End Sub

    Public Overrides Sub UpdateData()
        ' Reloads the page. It fetches the OWL analysis first, because UpdateLanguage and
        ' everything after it read it. Then it sets the masks, fills the strategy controls,
        ' rebuilds the locations and chooses a chart view.
        Chart?.Clear()

        moAnalysis = CType(Workspace.Project.Analyses.Item(eAnalysisType.OWL), ZaldaTix.Common.Analyses.OWL.Analysis)
        UpdateLanguage()

        Dim lsFormat As String = ""
        ' Decimal places for start and stop: 6 for mileposts, miles and kilometres, 3 for meters
        ' and 2 for feet. Any other unit leaves the mask empty. Head height always uses 2.
        If Workspace.Project.UsingMileposts.GetValue Then
            lsFormat = "f6"
        Else
            Select Case Workspace.Project.DistanceUnit
                Case eUnit.Feet
                    lsFormat = "f2"
                Case eUnit.Meters
                    lsFormat = "f3"
                Case eUnit.Miles
                    lsFormat = "f6"
                Case eUnit.Kilometers
                    lsFormat = "f6"
            End Select
        End If
        txtGrindingLocation.Mask.EditMask = lsFormat
        txtHeadHeight.Mask.EditMask = "f2"
        ' Ready stays false until the end so that filling the controls neither writes back into
        ' the strategy nor clears the AG analysis.
        Ready = False

        Dim loGrinderStrategy = moAnalysis.SelectedGrindingStrategy
        ' If there is no selected strategy, the setting controls keep whatever they showed before.
        If loGrinderStrategy IsNot Nothing Then
            txtMaxGrindingDepth.Text = loGrinderStrategy.MaxGrindingDepth.ToString
            AssignGrinder(loGrinderStrategy.Grinder)

            chkAvoidDeepGrinding.Checked = loGrinderStrategy.AvoidDeepGrinding.GetValue
            chkMinGroundLength.Checked = loGrinderStrategy.UseMinGroundLength.GetValue
            txtMinGroundLength.Text = loGrinderStrategy.MinGroundLength.ToString
            chkMinGroundGap.Checked = loGrinderStrategy.UseMinGroundGap.GetValue
            txtMinGroundGap.Text = loGrinderStrategy.MinGroundGap.ToString
        End If
        txtMinGroundGap.Enabled = chkMinGroundGap.Checked
        txtMinGroundLength.Enabled = chkMinGroundLength.Checked

        LoadLocations()

        ' The WIM button exists only when before-grinding results exist.
        Dim lbHasWimResults = (moAnalysis.BeforeGrindingResults IsNot Nothing)
        If lbHasWimResults Then
            tsbWimChart.Enabled = True
            tsbWimChart.Visible = True
        Else
            tsbWimChart.Enabled = False
            tsbWimChart.Visible = False
        End If

        ' The profile button also needs a cropped comparison profile that is not empty. If there
        ' are no results, the null-conditional comparison yields Nothing, and If treats that as
        ' false.
        Dim lbHasBeforeProfile = moAnalysis.BeforeGrindingResults?.ComparisonProfile.CroppedValues.Length > 0
        If lbHasBeforeProfile Then
            tsbProfileChart.Enabled = True
            tsbProfileChart.Visible = True
        Else
            tsbProfileChart.Enabled = False
            tsbProfileChart.Visible = False
        End If

        ' Use a previously selected view, if it is still valid.
        Dim lbNewView = (tsbWimChart.Checked AndAlso lbHasWimResults) = False AndAlso (tsbProfileChart.Checked AndAlso lbHasBeforeProfile) = False OrElse SelectedView = View.Undefined
        If lbNewView Then
            If lbHasBeforeProfile Then
                SelectedView = View.ProfileChart ' Do this first because the properties setters do the actual chart loading
            ElseIf lbHasWimResults Then
                SelectedView = View.WimChart
            Else
                SelectedView = View.Undefined
                Chart?.Clear()
            End If
        Else
            ' The kept view equals SelectedView, so the setter would not redraw; the chart is
            ' redrawn here directly.
            LoadVisualization()
        End If
        Ready = True
    End Sub

    ''' <summary>
    ''' Must be called to put the ribbon items into the given group. Add, remove and toggle go in
    ''' the Locations submenu, with Refresh warnings after a separator. Recommend and Blanket grind
    ''' come after another separator.
    ''' </summary>
    Friend Sub Initialize(aGroup As DevExpress.XtraBars.Ribbon.RibbonPageGroup)
        aGroup.ItemLinks.Add(tbbStrategy)
        aGroup.ItemLinks.Add(tbbGrinder)
        aGroup.ItemLinks.Add(tbbLocations)

        tbbLocations.ItemLinks.Add(tbbAddLocation)
        tbbLocations.ItemLinks.Add(tbbRemoveLocation)
        tbbLocations.ItemLinks.Add(tbbToggleLocations)
        tbbLocations.ItemLinks.Add(tbbLocationsRefresh)
        tbbLocationsRefresh.Links.Item(0).BeginGroup = True

        aGroup.ItemLinks.Add(tbbAutoGrind)
        aGroup.ItemLinks.Add(tbbLocationsBlanket)
        tbbAutoGrind.Links.Item(0).BeginGroup = True
    End Sub

    Public Overrides Sub UpdateLanguage()
        ' The total-ground label shows meters or feet depending on the project's metric setting.
        ' Without a project the label keeps its text.
        If Workspace.Project IsNot Nothing Then
            If Workspace.Project.UsingMetric.GetValue Then
                lblTotalGround.Text = Strings.TotalGrinded & UnitConversion.Units(eUnit.Meters).ToString(UnitFormat.ShortNameSpaceAndParantheses)
            Else
                lblTotalGround.Text = Strings.TotalGrinded & UnitConversion.Units(eUnit.Feet).ToString(UnitFormat.ShortNameSpaceAndParantheses)
            End If
        End If

        ' Unit labels for the strategy settings need both an analysis and a selected strategy, so
        ' a call made before UpdateData skips them.
        Dim loStrategy = moAnalysis?.SelectedGrindingStrategy
        If loStrategy IsNot Nothing Then
            lblMaxGrindingDepth.Text = String.Format("{0} ({1})", Strings.MaxGrindingDepth, loStrategy.MaxGrindingDepth.Unit)
            chkMinGroundLength.Text = String.Format("{0} ({1})", Strings.MinGroundLength, loStrategy.MinGroundLength.Unit)
            chkMinGroundGap.Text = String.Format("{0} ({1})", Strings.MinGroundGap, loStrategy.MinGroundGap.Unit)
        End If
        chkAvoidDeepGrinding.Text = Strings.AvoidDeepGrinding

        txtTotalGround.AccessibilityObject.Name = lblTotalGround.Text

        tbbStrategy.Caption = Strings.GrindingStrategy
        tbbGrinder.Caption = "Apply Grinder"
        tbbLocations.Caption = Strings.Locations
        tbbAutoGrind.Caption = "Recommend"
        tbbAddLocation.Caption = "Add location"
        tbbRemoveLocation.Caption = "Remove location"
        tbbToggleLocations.Caption = "Toggle locations"
        tbbLocationsBlanket.Caption = "Blanket grind"
        tbbLocationsRefresh.Caption = "Refresh warnings"
        tsbProfileChart.Text = "Profiles"
        tsbWimChart.Text = Strings.WIMIndex
        grpGrinder.Text = Strings.Grinder
        grpRecommended.Text = "Recommended grinding"

        Chart.UpdateStrings()
    End Sub

    ''' <summary>
    ''' Binds the grinder input control to a new view model over the given grinder. Every property
    ''' change from that view model clears the AG analysis.
    ''' </summary>
    Private Sub AssignGrinder(aGrinder As Grinder)
        ' If an existing profile is about to get a new set of values, remove it's binding so controls don't try to update.
        If GrinderInputsVM IsNot Nothing Then
            RemoveHandler GrinderInputsVM.PropertyChanged, AddressOf Me.GrinderInputsVM_PropertyChanged
        End If
        GrinderInputsVM = New GrinderVM(aGrinder)
        ucGrinderInputs.DataSource = GrinderInputsVM
        AddHandler GrinderInputsVM.PropertyChanged, AddressOf Me.GrinderInputsVM_PropertyChanged
    End Sub

    ''' <summary>
    ''' Recomputes the total ground length, then redraws only the location overlay on the first
    ''' selected profile's section. It uses the Y range saved by the last LoadVisualization.
    ''' </summary>
    Friend Sub RefreshLocations()
        UpdateTotalGround()

        Dim loSelectedSection = moAnalysis.SelectedProfiles.Item(0).Expand(moAnalysis.FilesReadOnly)
        Charts.DrawGrindingLocations(Chart.Chart, loSelectedSection.File, loSelectedSection.Section, moAnalysis.SelectedGrindingStrategy.GrindingLocations, _ChartDataMinY, _ChartDataMaxY)
    End Sub

    ''' <summary>
    ''' A new location starts enabled and in the Forward direction. It is added at the end of both
    ''' the model and the table, so row order keeps matching location order, and the grid then moves
    ''' to that last row.
    ''' </summary>
    Private Sub AddLocation()
        Dim loLocation = New GrindingLocation
        loLocation.Direction.SetValue(eGrindingDirection.Forward)
        loLocation.Enabled.SetValue(True)
        moAnalysis.SelectedGrindingStrategy.GrindingLocations.Add(loLocation)

        Dim loLocationRow = Locations.NewRow
        UpdateRowFromModel(loLocationRow, loLocation)
        Locations.Rows.Add(loLocationRow)
        gvLocations.MoveLast()
    End Sub

    ''' <summary>
    ''' Removes the focused row and the location with the same key, then recomputes the total.
    ''' Because the same item leaves both lists, row order still matches location order.
    ''' </summary>
    Private Sub RemoveCurrentLocation()
        Dim loRow = gvLocations.GetFocusedDataRow
        Dim lsKey As String = CStr(loRow.Item("Key"))
        Locations.Rows.Remove(loRow)
        moAnalysis.SelectedGrindingStrategy.GrindingLocations.Remove(lsKey)
        UpdateTotalGround()
    End Sub

    ''' <summary>
    ''' Rows are addressed by position here. This relies on the table rows being in the same order
    ''' as the strategy's locations, which LoadLocations, AddLocation and RemoveCurrentLocation
    ''' maintain.
    ''' </summary>
    Private Sub RefreshWarnings()
        ' Get the latest warnings for the locations.
        moAnalysis.RefreshLocationWarnings(moAnalysis.FilesReadOnly)
        Dim loLocations = moAnalysis.SelectedGrindingStrategy.GrindingLocations
        For liLocationIndex = 0 To loLocations.Count - 1
            If loLocations.Item(liLocationIndex).DeepGrindingWarning.GetValue Then
                Locations.Rows(liLocationIndex).Item(5) = Strings.DeepGrinding
            Else
                Locations.Rows(liLocationIndex).Item(5) = Strings.NotApplicable
            End If
        Next
        RefreshLocations()
    End Sub

    Private Sub ToggleLocations()
        ' If every location is enabled, all are disabled; otherwise all are enabled. For example,
        ' three locations with one disabled become all enabled, while three enabled become all
        ' disabled. An empty list gives false, but there is nothing to set.
        Dim lbEnable = If(moAnalysis.SelectedGrindingStrategy.GrindingLocations.All(Function(item) item.Enabled.GetValue), False, True)
        For Each loLocation In moAnalysis.SelectedGrindingStrategy.GrindingLocations
            loLocation.Enabled.SetValue(lbEnable)
        Next

        ' The table rows are updated directly so the grid matches the model without a full reload.
        For Each loRow As DataRow In Locations.Rows
            loRow.Item(0) = lbEnable
        Next
    End Sub

    ''' <summary>
    ''' Recomputes the strategy's total grinding length against the file of the first selected
    ''' profile and shows it. With no strategy the box is blank.
    ''' </summary>
    Private Sub UpdateTotalGround()
        Dim loStrategy = moAnalysis.SelectedGrindingStrategy
        If loStrategy Is Nothing Then
            txtTotalGround.Text = ""
            Exit Sub
        End If

        loStrategy.UpdateTotalGround(moAnalysis.SelectedProfiles.Item(0).Expand(moAnalysis.FilesReadOnly).File)
        txtTotalGround.Text = moAnalysis.SelectedGrindingStrategy.TotalGrindingLength.ToString()
    End Sub

    ''' <summary>
    ''' Converts the model's start and stop sample indices into milepost or distance values in the
    ''' file's units. The length column is the stop distance minus the start distance, in meters
    ''' when metric and otherwise in feet; for example, start at 120.0 m and stop at 370.5 m gives
    ''' 250.5. Direction is stored as the same ListItem type the dropdown holds.
    ''' </summary>
    Private Sub UpdateRowFromModel(aRow As DataRow, aModel As GrindingLocation)
        Dim loFile = moAnalysis.FilesReadOnly(moAnalysis.SelectedProfiles.Item(0).FileKey.GetValue)
        aRow.BeginEdit()
        aRow.Item(0) = aModel.Enabled.GetValue
        If Workspace.Project.UsingMileposts.GetValue Then
            aRow.Item(1) = loFile.Mileposts.GetValue(aModel.StartIndex.GetValue)
            aRow.Item(2) = loFile.Mileposts.GetValue(aModel.StopIndex.GetValue)
        Else
            aRow.Item(1) = loFile.Distance.GetValue(aModel.StartIndex.GetValue)
            aRow.Item(2) = loFile.Distance.GetValue(aModel.StopIndex.GetValue)
        End If
        aRow.Item(3) = New ListItem(Of eGrindingDirection)(aModel.Direction.ToString, aModel.Direction.GetValue)
        aRow.Item(4) = aModel.HeadHeight.GetValue
        If aModel.DeepGrindingWarning.GetValue Then
            aRow.Item(5) = Strings.DeepGrinding
        Else
            aRow.Item(5) = Strings.NotApplicable
        End If
        aRow.Item(6) = aModel.Key
        If moAnalysis.UsingMetric Then
            aRow.Item(7) = loFile.Distance.GetValue(aModel.StopIndex.GetValue, eUnit.Meters) - loFile.Distance.GetValue(aModel.StartIndex.GetValue, eUnit.Meters)
        Else
            aRow.Item(7) = loFile.Distance.GetValue(aModel.StopIndex.GetValue, eUnit.Feet) - loFile.Distance.GetValue(aModel.StartIndex.GetValue, eUnit.Feet)
        End If
        aRow.EndEdit()
    End Sub

    ''' <summary>
    ''' Draws the chosen chart on screen, with False as the last argument, and saves its Y range for
    ''' later overlay redraws. The WIM chart also resets its default axis ranges. The chart's
    ''' toolbar is joined to the right of the visualization strip. With Undefined, nothing is drawn.
    ''' </summary>
    Private Sub LoadVisualization()
        Select Case SelectedView
            Case View.ProfileChart
                Dim loChartGenerator = New GrindingProfileChart
                loChartGenerator.Draw(moAnalysis, Chart.Chart, False)
                _ChartDataMaxY = loChartGenerator.DataMaxY
                _ChartDataMinY = loChartGenerator.DataMinY
                Chart.BringToFront()
                tspVisualization.Join(Chart.tsChart, tsVisualization.Right, 0)
            Case View.WimChart
                Dim loChartGenerator = New GrindingWimChart
                loChartGenerator.Draw(moAnalysis, Chart.Chart, False)
                _ChartDataMaxY = loChartGenerator.DataMaxY
                _ChartDataMinY = loChartGenerator.DataMinY
                Chart.UpdateDefaultAxisRanges(True)
                Chart.BringToFront()
                tspVisualization.Join(Chart.tsChart, tsVisualization.Right, 0)
        End Select
    End Sub

    ''' <summary>
    ''' Shows a status window and runs CreateRecommendedStrategy on the thread pool so the form
    ''' stays responsive. After the Await, execution returns to the UI thread, which hides the
    ''' window, clears the AG analysis and rebuilds the table and the overlay from the new
    ''' locations.
    ''' </summary>
    Private Async Sub tbbAutoGrind_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs)
        Dim loViewModel = New StatusVM
        loViewModel.Message = "Creating suggested grinding locations..."
        Dim loView = Wpf.WpfHost.CreateStatusWindow(loViewModel, ParentForm)
        loView.Show()

        Await Task.Run(Function() moAnalysis.CreateRecommendedStrategy(moAnalysis.FilesReadOnly, moAnalysis.UnitInfo))

        loView.Hide()
        moAnalysis.ClearAGAnalysis()
        LoadLocations()
        RefreshLocations()
    End Sub

End Class
