' Edits the grinding setup of the project's OWL analysis: grinder parameters in text boxes, a grid
' of grinding locations bound to a DataTable, and a locations chart. UpdateData fetches the
' analysis, sets the edit masks for the current units, fills the grinder-type list, then calls
' LoadGrinder and LoadLocations to fill the controls from the model. The edit handlers write
' values back into the analysis, clear the auto-grinding results and reload the grid. The _loaded
' flag is False while the code fills controls itself, so change events raised by that filling are
' ignored. UpdateData must run before any handler that reads _analysis, and ClearData drops that
' reference again.
Imports System.Globalization
Imports ZaldaTix.Common
Imports ZaldaTix.Common.Analyses.Grinding
Imports ZaldaTix.Common.Analyses.OWL
Imports ZaldaTix.Win
Imports ZaldaTix.Win.Analyses.OWL
Imports LORDATIX
Imports LORDATIX.UI.Win

Namespace ZaldaTix.WinForms
Friend NotInheritable Class ucOWLGrinding
    ''' <summary>
    ''' OWL analysis taken from the project in UpdateData; it is Nothing before that and after
    ''' ClearData.
    ''' </summary>
    Private _analysis As Analysis
    ''' <summary>
    ''' Rebuilt on every LoadLocations. Code reads its columns by position: 0 enabled, 1 start, 2
    ''' stop, 3 direction, 4 head height, 5 read-only, 6 hidden location key, 7 read-only and
    ''' right-aligned.
    ''' </summary>
    Private _dtGrindingLocations As DataTable
    ''' <summary>
    ''' One editor shared by the start and stop columns; UpdateData sets its EditMask from the
    ''' project's distance unit.
    ''' </summary>
    Private _ri_GrindDistance As DevExpress.XtraEditors.Repository.RepositoryItemTextEdit
    Friend Sub New()
        InitializeComponent()
        ' Null input is refused, and the numeric mask is also used as the display format, so a
        ' cell shows the same digits while editing and while idle.
        _ri_GrindDistance = New DevExpress.XtraEditors.Repository.RepositoryItemTextEdit()
        _ri_GrindDistance.AllowNullInput = DevExpress.Utils.DefaultBoolean.False
        _ri_GrindDistance.Mask.MaskType = DevExpress.XtraEditors.Mask.MaskType.Numeric
        _ri_GrindDistance.Mask.UseMaskAsDisplayFormat = True
    End Sub


    ''' <summary>
    ''' Printing draws the same chart with True; UpdateData draws the screen chart with False.
    ''' </summary>
    Private Sub chartLocations_DrawChartForPrinting(ByVal chart As ChartEx) Handles chartLocations.DrawChartForPrinting
        Charts.DrawGrindingLocationsChart(chart, True)
    End Sub

    ''' <summary>
    ''' PostEditor sends the checkbox value to the grid at once, so CellValueChanged runs without
    ''' the user leaving the cell.
    ''' </summary>
    Private Sub chkEnabled_EditValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chkEnabled.EditValueChanged
        If _loaded Then gvLocations.PostEditor()
    End Sub
    ''' <summary>
    ''' Same as the checkbox: the chosen direction is posted at once so the row is written back
    ''' straight away.
    ''' </summary>
    Private Sub ddDirection_EditValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles ddDirection.EditValueChanged
        If _loaded Then gvLocations.PostEditor()
    End Sub
    ''' <summary>
    ''' Writes the whole edited row back to its grinding location (enabled, direction, head height,
    ''' start and stop), not only the changed cell, then rebuilds the grid and redraws the chart.
    ''' </summary>
    Private Sub gvLocations_CellValueChanged(sender As Object, e As DevExpress.XtraGrid.Views.Base.CellValueChangedEventArgs) Handles gvLocations.CellValueChanged
        If _loaded Then
            Dim grindingLocationIndex As Integer
            Dim originalKey As String = String.Empty
            Dim key As String = String.Empty
            Dim file As LORDATIX.Profiles.File
            Dim row As DataRow

            ' The row handle is used directly as the table row index, so the grid's row order is
            ' taken to match the table's.
            row = _dtGrindingLocations.Rows(e.RowHandle)

            System.Windows.Forms.Application.DoEvents()
            Utils.AddTrace(Name, "CellValueChanged", e.RowHandle.ToString(CultureInfo.InvariantCulture) + ";" + e.Column.Name + ";" + e.Value.ToString())

            Dim grindingLocation As GrindingLocation
            ' An editable strategy is changed in place, and the location is found by the hidden
            ' key in column 6. Otherwise the strategy is cloned. The clone gets the old strategy
            ' key as its OriginalKey and becomes the selected strategy. The location is then
            ' looked up in it by the key passed to Clone, so the edit goes to the copy.
            If _analysis.GrindingSetup.SelectedStrategy.AllowEdit.GetValue() Then
                grindingLocation = _analysis.GrindingSetup.SelectedStrategy.GrindingLocations.Item(CType(row.Item(6), String))
            Else
                originalKey = _analysis.GrindingSetup.Strategies.Clone(_analysis.GrindingSetup.StrategyKey.GetValue(), CType(row.Item(6), String), key)
                _analysis.GrindingSetup.Strategies.Item(originalKey).OriginalKey.SetValue(_analysis.GrindingSetup.StrategyKey.GetValue())
                _analysis.GrindingSetup.StrategyKey.SetValue(originalKey)
                grindingLocation = _analysis.GrindingSetup.SelectedStrategy.GrindingLocations.Item(key)
            End If

            ' Column 3 holds the ListItem added in Load, so its Value is the direction enum.
            grindingLocation.Direction.SetValue(CType(row.Item(3), ListItem(Of GrindingDirection.eGrindingDirection)).Value)
            grindingLocation.Enabled.SetValue(CType(row.Item(0), Boolean))
            grindingLocation.HeadHeight.SetValue(CType(row.Item(4), Single))

            ' Typed positions are snapped to sample indexes of the strategy's file, using
            ' mileposts or distance as the project uses. For example, a start of 1250 becomes the
            ' index of the sample whose value is nearest 1250.
            file = ZaldaTix.Common.Application.Project.Files.Item(_analysis.GrindingSetup.SelectedStrategy.FileKey.GetValue())
            If ZaldaTix.Common.Application.Project.UsingMileposts.GetValue() Then
                grindingLocationIndex = file.Mileposts.FindNearestIndex(CType(row.Item(1), Double))
                grindingLocation.StartIndex.SetValue(grindingLocationIndex)
                grindingLocationIndex = file.Mileposts.FindNearestIndex(CType(row.Item(2), Double))
                grindingLocation.StopIndex.SetValue(grindingLocationIndex)
            Else
                grindingLocationIndex = file.Distance.FindNearestIndex(CType(row.Item(1), Double))
                grindingLocation.StartIndex.SetValue(grindingLocationIndex)
                grindingLocationIndex = file.Distance.FindNearestIndex(CType(row.Item(2), Double))
                grindingLocation.StopIndex.SetValue(grindingLocationIndex)
            End If

            ' The reload shows the snapped positions as the values the indexes map back to.
            ' Clearing the auto-grinding analysis then marks earlier totals as out of date before
            ' the chart is redrawn.
            LoadLocations()
            '*** set no total analyzed
            _analysis.ClearAGAnalysis()
            Charts.DrawGrindingLocations(chartLocations.Chart)
        End If
    End Sub

    ''' <summary>
    ''' Shows head height with no decimals, using the focused column's format provider, e.g. 1234.6
    ''' as "1,235" under an English culture. Handled stops the default formatting from running after
    ''' it.
    ''' </summary>
    Private Sub txtHeadHeight_FormatEditValue(sender As Object, e As DevExpress.XtraEditors.Controls.ConvertEditValueEventArgs) Handles txtHeadHeight.FormatEditValue
        If Not e.Value Is Nothing Then '*** causeing stackoverflow exception when empty
            e.Value = Convert.ToSingle(e.Value).ToString("N0", gvLocations.FocusedColumn.DisplayFormat.Format)
            e.Handled = True
        End If
    End Sub
    ''' <summary>
    ''' Same formatting as head height, but the value is converted as a Double for distances.
    ''' </summary>
    Private Sub txtGrindingLocation_FormatEditValue(sender As Object, e As DevExpress.XtraEditors.Controls.ConvertEditValueEventArgs)
        If Not e.Value Is Nothing Then '*** causeing stackoverflow exception when empty
            e.Value = Convert.ToDouble(e.Value).ToString("N0", gvLocations.FocusedColumn.DisplayFormat.Format)
            e.Handled = True
        End If
    End Sub

#Region "TextBoxes"
    ''' <summary>
    ''' Stores the chosen grinder type. LoadGrinder then refills the fields from SelectedGrinder and
    ''' sets which fields are read-only. GrinderChanged clears results and reloads the locations.
    ''' </summary>
    Private Sub ddGrinderType_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles ddGrinderType.SelectedIndexChanged
        If Not _loaded Then
            Return
        End If

        Utils.AddTrace(Name, ddGrinderType.Name, ddGrinderType.Text)
        _analysis.GrindingSetup.GrinderType.SetValue(ddGrinderType.SelectedInt32Item().Value)

        LoadGrinder()
        GrinderChanged()
    End Sub

    ''' <summary>
    ''' Each grinder text box follows this pattern: ignore it during loading, trace it, convert the
    ''' text to Single with CType under the current culture, store it on SelectedGrinder, then call
    ''' GrinderChanged.
    ''' </summary>
    Private Sub txtMaxGrindingDepth_EditValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtMaxGrindingDepth.EditValueChanged
        If Not _loaded Then
            Return
        End If

        Utils.AddTrace(Name, txtMaxGrindingDepth.Name, txtMaxGrindingDepth.Text)
        _analysis.GrindingSetup.SelectedGrinder.MaxGrindingDepth.SetValue(CType(txtMaxGrindingDepth.Text, Single))

        GrinderChanged()
    End Sub

    Private Sub txtHeadPosition_EditValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtHeadPosition.EditValueChanged
        If Not _loaded Then
            Return
        End If

        Utils.AddTrace(Name, txtHeadPosition.Name, txtHeadPosition.Text)
        _analysis.GrindingSetup.SelectedGrinder.HeadPosition.SetValue(CType(txtHeadPosition.Text, Single))

        GrinderChanged()
    End Sub

    Private Sub txtWheelbase_EditValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtWheelbase.EditValueChanged
        If Not _loaded Then
            Return
        End If

        Utils.AddTrace(Name, txtWheelbase.Name, txtWheelbase.Text)
        _analysis.GrindingSetup.SelectedGrinder.Wheelbase.SetValue(CType(txtWheelbase.Text, Single))

        GrinderChanged()
    End Sub

    Private Sub txtTandemSpread_EditValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtTandemSpread.EditValueChanged
        If Not _loaded Then
            Return
        End If

        Utils.AddTrace(Name, txtTandemSpread.Name, txtTandemSpread.Text)
        _analysis.GrindingSetup.SelectedGrinder.TandemSpread.SetValue(CType(txtTandemSpread.Text, Single))

        GrinderChanged()
    End Sub

    Private Sub txtGrinderWavelengthCutoff_EditValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtGrinderWavelengthCutoff.EditValueChanged
        If Not _loaded Then
            Return
        End If

        Utils.AddTrace(Name, txtGrinderWavelengthCutoff.Name, txtGrinderWavelengthCutoff.Text)
        _analysis.GrindingSetup.SelectedGrinder.ShortWavelengthCutoff.SetValue(CType(txtGrinderWavelengthCutoff.Text, Single))

        GrinderChanged()
    End Sub

#End Region

    ''' <summary>
    ''' Binds an empty table until UpdateData loads real data. The direction items added here are
    ''' the objects that CellValueChanged later casts from column 3.
    ''' </summary>
    Private Sub ucOWLGrinding_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        _dtGrindingLocations = New DataTable()
        _dtGrindingLocations.Locale = CultureInfo.CurrentCulture
        Me.grdLocations.DataSource = _dtGrindingLocations

        Me.ddDirection.Items.Add(New ListItem(Of GrindingDirection.eGrindingDirection)(My.Resources.Strings.Forward, GrindingDirection.eGrindingDirection.Forward))
        Me.ddDirection.Items.Add(New ListItem(Of GrindingDirection.eGrindingDirection)(My.Resources.Strings.ForwardForward, GrindingDirection.eGrindingDirection.ForwardForward))
        Me.ddDirection.Items.Add(New ListItem(Of GrindingDirection.eGrindingDirection)(My.Resources.Strings.ForwardReverse, GrindingDirection.eGrindingDirection.ForwardReverse))
        Me.ddDirection.Items.Add(New ListItem(Of GrindingDirection.eGrindingDirection)(My.Resources.Strings.Reverse, GrindingDirection.eGrindingDirection.Reverse))
        Me.ddDirection.Items.Add(New ListItem(Of GrindingDirection.eGrindingDirection)(My.Resources.Strings.ReverseForward, GrindingDirection.eGrindingDirection.ReverseForward))
        Me.ddDirection.Items.Add(New ListItem(Of GrindingDirection.eGrindingDirection)(My.Resources.Strings.ReverseReverse, GrindingDirection.eGrindingDirection.ReverseReverse))
    End Sub

#Region "Base Overrides"
    ''' <summary>
    ''' Commits a pending cell edit, but only when focus is inside the grid, so the edit reaches the
    ''' model before the caller goes on.
    ''' </summary>
    Friend Sub FinishEditing()
        If grdLocations.ContainsFocus Then
            gvLocations.CloseEditor()
        End If
    End Sub

    ''' <summary>
    ''' Fills the grinder fields from SelectedGrinder with _loaded False, so their EditValueChanged
    ''' handlers do not write the values straight back. Only the Custom type makes the fields other
    ''' than max grinding depth editable. _loaded is set True at the end even when UpdateData called
    ''' it.
    ''' </summary>
    Private Sub LoadGrinder()
        Dim useCustomValues As Boolean
        useCustomValues = _analysis.GrindingSetup.GrinderType.GetValue() = GrinderType.eGrinderType.Custom

        _loaded = False
        Dim grinder As Grinder

        grinder = _analysis.GrindingSetup.SelectedGrinder
        ' The mask takes its digit count from the model's display format, e.g. 2 decimals gives
        ' "N2".
        txtMaxGrindingDepth.Properties.Mask.EditMask = "N" + grinder.MaxGrindingDepth.DisplayFormat.NumberDecimalDigits.ToString(CultureInfo.InvariantCulture)
        txtMaxGrindingDepth.EditValue = grinder.MaxGrindingDepth.ToString()

        txtHeadPosition.Properties.Mask.EditMask = "P"
        txtHeadPosition.Properties.ReadOnly = Not useCustomValues
        txtHeadPosition.Text = grinder.HeadPosition.ToString()

        txtWheelbase.Properties.Mask.EditMask = "D" + grinder.Wheelbase.DisplayFormat.NumberDecimalDigits.ToString(CultureInfo.InvariantCulture)
        txtWheelbase.Properties.ReadOnly = Not useCustomValues
        txtWheelbase.Text = grinder.Wheelbase.ToString()

        txtTandemSpread.Properties.Mask.EditMask = "N" + grinder.TandemSpread.DisplayFormat.NumberDecimalDigits.ToString(CultureInfo.InvariantCulture)
        txtTandemSpread.Properties.ReadOnly = Not useCustomValues
        txtTandemSpread.Text = grinder.TandemSpread.ToString()

        txtGrinderWavelengthCutoff.Properties.Mask.EditMask = "N" + grinder.ShortWavelengthCutoff.DisplayFormat.NumberDecimalDigits.ToString(CultureInfo.InvariantCulture)
        txtGrinderWavelengthCutoff.Properties.ReadOnly = Not useCustomValues
        txtGrinderWavelengthCutoff.Text = grinder.ShortWavelengthCutoff.ToString()

        grinder = Nothing
        _loaded = True
    End Sub
    ''' <summary>
    ''' Rebuilds the locations table and grid. It keeps the scroll position, focused row and focused
    ''' column, and restores each one only if it is still in range. For example, focus on row 7 is
    ''' not restored when the new table has 5 rows.
    ''' </summary>
    Private Sub LoadLocations()
        Dim scrollPosition As Integer
        Dim focusedRowHandle As Integer
        Dim focusedColumnIndex As Integer

        scrollPosition = gvLocations.TopRowIndex
        focusedRowHandle = gvLocations.FocusedRowHandle
        focusedColumnIndex = -1
        If gvLocations.FocusedColumn IsNot Nothing Then focusedColumnIndex = gvLocations.FocusedColumn.AbsoluteIndex

        _loaded = False

        ' PopulateColumns creates the columns again, so every editor and column option below has
        ' to be attached again after each rebuild.
        _dtGrindingLocations = Tables.CreateGrindingLocationsTable(_analysis, True)
        gvLocations.BeginUpdate()

        grdLocations.DataSource = _dtGrindingLocations
        gvLocations.PopulateColumns()
        grdLocations.UpdateColumnFormats()
        ' The total ground is recalculated only after an analysis has run with a strategy
        ' selected. It uses the file of the first selected profile, otherwise the text box keeps
        ' its previous value.
        If _analysis.SelectedProfiles.Count <> 0 Then        '*** invalid selected profile index exception
            If _analysis.Analyzed AndAlso _analysis.GrindingSetup.StrategyKey.GetValue().Length <> 0 Then
                _analysis.GrindingSetup.SelectedStrategy.UpdateTotalGround(_analysis.SelectedProfiles(0).Expand(_analysis.FilesReadOnly).File)
                txtTotalGround.Text = _analysis.GrindingSetup.SelectedStrategy.TotalGrindingLength.ToString()
            End If
        End If

        gvLocations.Columns(0).ColumnEdit = chkEnabled
        gvLocations.Columns(1).ColumnEdit = _ri_GrindDistance
        gvLocations.Columns(2).ColumnEdit = _ri_GrindDistance
        gvLocations.Columns(3).ColumnEdit = ddDirection
        gvLocations.Columns(4).ColumnEdit = txtHeadHeight
        gvLocations.Columns(5).OptionsColumn.AllowEdit = False
        gvLocations.Columns(5).OptionsColumn.ReadOnly = True
        gvLocations.Columns(6).Visible = False  ' Hide the Grind Key column
        gvLocations.Columns(7).AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Far
        gvLocations.Columns(7).OptionsColumn.AllowEdit = False
        gvLocations.Columns(7).OptionsColumn.ReadOnly = True

        If scrollPosition < gvLocations.RowCount Then
            gvLocations.TopRowIndex = scrollPosition
        End If
        If focusedRowHandle < gvLocations.RowCount Then
            gvLocations.FocusedRowHandle = focusedRowHandle
        End If
        If focusedColumnIndex <> -1 Then gvLocations.FocusedColumn = gvLocations.Columns(focusedColumnIndex)
        gvLocations.EndUpdate()
        gvLocations.BestFitColumns()
        _loaded = True
    End Sub
    ''' <summary>
    ''' Drops the analysis and table references and empties the chart. UpdateData has to run again
    ''' before the control is used.
    ''' </summary>
    Friend Overrides Sub ClearData()
        _dtGrindingLocations = Nothing
        _analysis = Nothing
        chartLocations.Clear()
    End Sub

    ''' <summary>
    ''' Order matters: the analysis is fetched first, then masks are set, the grinder list is
    ''' filled, grinder and location controls are loaded, and labels are updated last because they
    ''' read the selected grinder's units.
    ''' </summary>
    Friend Overrides Sub UpdateData()
        chartLocations.Clear()

        _analysis = CType(ZaldaTix.Common.Application.Project.Analyses.Item(ZaldaTix.Common.AnalysisType.eAnalysisType.OWL), Analysis)

        Charts.DrawGrindingLocationsChart(chartLocations.Chart, False)
        chartLocations.UpdateDefaultAxisRanges(True)

        ' Mileposts and miles or kilometres use two decimals. Feet and metres use whole numbers.
        ' Any other distance unit leaves the mask as it was.
        If ZaldaTix.Common.Application.Project.UsingMileposts.GetValue() Then
            _ri_GrindDistance.Mask.EditMask = "N2"
        Else
            Select Case ZaldaTix.Common.Application.Project.DistanceUnit
                Case eUnit.Feet : _ri_GrindDistance.Mask.EditMask = "N0"
                Case eUnit.Meters : _ri_GrindDistance.Mask.EditMask = "N0"
                Case eUnit.Miles : _ri_GrindDistance.Mask.EditMask = "N2"
                Case eUnit.Kilometers : _ri_GrindDistance.Mask.EditMask = "N2"
            End Select
        End If

        ' Head height is shown whole in metric and with three decimals otherwise.
        If ZaldaTix.Common.Application.Project.UsingMetric.GetValue() Then
            txtHeadHeight.Mask.EditMask = "N0"
        Else
            txtHeadHeight.Mask.EditMask = "N3"
        End If

        _loaded = False

        ' _loaded is False here, so SetCurrentItem does not trigger the grinder-type handler while
        ' the list is filled.
        ddGrinderType.Properties.Items.Clear()
        ddGrinderType.AddItem(Common.Analyses.Grinding.GrinderType.ToString(GrinderType.eGrinderType.Custom), GrinderType.eGrinderType.Custom)
        ddGrinderType.AddItem(Common.Analyses.Grinding.GrinderType.ToString(GrinderType.eGrinderType.Wheelbase18Foot), GrinderType.eGrinderType.Wheelbase18Foot)
        ddGrinderType.AddItem(Common.Analyses.Grinding.GrinderType.ToString(GrinderType.eGrinderType.Wheelbase25Foot), GrinderType.eGrinderType.Wheelbase25Foot)
        ddGrinderType.SetCurrentItem(_analysis.GrindingSetup.GrinderType.GetValue())

        LoadGrinder()
        LoadLocations()

        UpdateLanguage()

        _loaded = True
    End Sub

    ''' <summary>
    ''' Any grinder change moves the setup away from the default strategy to the one-grind strategy
    ''' and resets AutoGrindingDone. Results are always cleared and the grid is reloaded, even when
    ''' a different strategy is already selected.
    ''' </summary>
    Private Sub GrinderChanged()
        If _analysis.GrindingSetup.StrategyKey.GetValue() = _analysis.GrindingSetup.Strategies.DefaultStrategy.Key Then
            _analysis.GrindingSetup.StrategyKey.SetValue(_analysis.GrindingSetup.Strategies.OneGrindStrategy.Key)
            _analysis.AutoGrindingDone = False
        End If

        _analysis.ClearAGAnalysis()
        LoadLocations()
    End Sub

    ''' <summary>
    ''' The unit labels need the analysis, and the total-ground label needs the project; each is
    ''' skipped when its source is Nothing. Accessibility names are copied from the label texts, so
    ''' they must be set after the labels.
    ''' </summary>
    Friend Overrides Sub UpdateLanguage()
        If _analysis IsNot Nothing Then
            lblMaxGrindingDepth.Text = My.Resources.Strings.MaxGrindingDepth & _analysis.GrindingSetup.SelectedGrinder.MaxGrindingDepth.Unit.ToString(eUnitFormat.ShortNameSpaceAndParantheses)
            lblWheelbase.Text = My.Resources.Strings.Wheelbase & _analysis.GrindingSetup.SelectedGrinder.Wheelbase.Unit.ToString(eUnitFormat.ShortNameSpaceAndParantheses)
            lblTandemSpread.Text = My.Resources.Strings.TandemSpread & _analysis.GrindingSetup.SelectedGrinder.TandemSpread.Unit.ToString(eUnitFormat.ShortNameSpaceAndParantheses)
            lblGrinderWavelengthCutoff.Text = My.Resources.Strings.ShortCutoffWavelength & _analysis.GrindingSetup.SelectedGrinder.ShortWavelengthCutoff.Unit.ToString(eUnitFormat.ShortNameSpaceAndParantheses)
        End If

        If ZaldaTix.Common.Application.Project IsNot Nothing Then
            If ZaldaTix.Common.Application.Project.UsingMetric.GetValue() Then
                lblTotalGround.Text = My.Resources.Strings.TotalGrinded & UnitConversion.Unit(eUnit.Meters).ToString(eUnitFormat.ShortNameSpaceAndParantheses)
            Else
                lblTotalGround.Text = My.Resources.Strings.TotalGrinded & UnitConversion.Unit(eUnit.Feet).ToString(eUnitFormat.ShortNameSpaceAndParantheses)
            End If
        End If
        grpGrinder.Text = My.Resources.Strings.Grinder

        lblGrinderType.Text = My.Resources.Strings.GrinderType
        lblHeadPosition.Text = My.Resources.Strings.HeadPosition

        chartLocations.UpdateStrings()

        ddGrinderType.AccessibilityObject.Name = lblGrinderType.Text
        txtMaxGrindingDepth.AccessibilityObject.Name = lblMaxGrindingDepth.Text
        txtHeadPosition.AccessibilityObject.Name = lblHeadPosition.Text
        txtWheelbase.AccessibilityObject.Name = lblWheelbase.Text
        txtTandemSpread.AccessibilityObject.Name = lblTandemSpread.Text
        txtGrinderWavelengthCutoff.AccessibilityObject.Name = lblGrinderWavelengthCutoff.Text
        txtTotalGround.AccessibilityObject.Name = lblTotalGround.Text
    End Sub
#End Region

End Class


End Namespace
