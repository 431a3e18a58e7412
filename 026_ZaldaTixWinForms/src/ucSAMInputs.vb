' Edits the inputs of the project's smoothness-assurance analysis through a three-row ride-quality
' grid, a ride-quality index list, comparison settings, a leave-out checkbox and a profile
' selector. UpdateData fetches the analysis into m_zaldatix and fills every control while
' AllowHandlers is False, and ClearData drops it again. Handlers that change inputs run only while
' AllowHandlers is True, write the new value into m_zaldatix, and then call ClearBGAnalysis and
' ClearAGAnalysis. Grid row handles 0, 1 and 2 stand for the short continuous, long continuous and
' fixed interval rows in every method that reads the grid.
Imports LORDATIX.UI.Win
Imports DevExpress.XtraEditors.Controls
Imports DevExpress.XtraGrid.Views.Grid
Imports DevExpress.XtraGrid.Views.Base
Imports DevExpress.XtraEditors
Imports ZaldaTix.Common.Analyses.SAM
Imports System.IO
Imports ZaldaTix.Common
Imports LORDATIX
Imports ZaldaTix.Common.Analyses
Imports ZaldaTix.Common.Analyses.RQ

Namespace ZaldaTix.WinForms
''' <summary>
''' ClearData, UpdateData and UpdateLanguage override base members; UpdateData must run before any
''' loader here, because all of them read m_zaldatix.
''' </summary>
Friend Class ucSAMInputs
    ''' <summary>
    ''' Analysis being edited; Nothing until UpdateData runs and again after ClearData, so code that
    ''' can run in that window must test it, as UpdateLanguage does.
    ''' </summary>
    Dim m_zaldatix As SAM.Analysis

    ''' <summary>
    ''' Replaces the grid's data with a new three-row DataTable on each call rather than updating
    ''' cells. The threshold mask takes its decimal count from ShortThreshold only, and the column
    ''' captions take their units from the short row, so the headers show the short row's units for
    ''' all three rows.
    ''' </summary>
    Private Sub LoadRideQuality()
        Dim myDT As New DataTable
        ' Example: with NumberDecimalDigits 2, a metric threshold gets mask "n2;-f" and an English
        ' or unitless one gets "f2;-f"; the standard n format adds group separators where f does
        ' not.
        If m_zaldatix.SelectedAnalysis.ShortThreshold.HasUnits Then
            If m_zaldatix.SelectedAnalysis.ShortThreshold.Unit.Metric Then
                Me.txtRQThreshold.Mask.EditMask = "n" & CStr(m_zaldatix.SelectedAnalysis.ShortThreshold.DisplayFormat.NumberDecimalDigits) & ";-f" ' metric format 
            Else
                Me.txtRQThreshold.Mask.EditMask = "f" & CStr(m_zaldatix.SelectedAnalysis.ShortThreshold.DisplayFormat.NumberDecimalDigits) & ";-f" ' english format 
            End If
        Else
            Me.txtRQThreshold.Mask.EditMask = "f" & CStr(m_zaldatix.SelectedAnalysis.ShortThreshold.DisplayFormat.NumberDecimalDigits) & ";-f" ' unitless format 
        End If
        myDT.Locale = Globalization.CultureInfo.CurrentCulture
        myDT.Columns.Add("Analysis", GetType(System.String))
        myDT.Columns.Add("Baselength", GetType(System.Single))
        myDT.Columns.Add("RQ Index", GetType(System.Single))
        ' Hist holds only caption text; the click behaviour comes from lnkRQHistogram, which
        ' CustomRowCellEdit sets as the editor of this column.
        myDT.Columns.Add("Hist", GetType(System.String))
        With myDT
            ' Row order here fixes the row handles 0, 1 and 2 that CellValueChanged,
            ' ShowHistogramInputs, ShowingEditor and CustomRowCellEdit switch on; adding or
            ' reordering rows must be matched in each of them.
            Dim myDR As DataRow = .Rows.Add
            myDR(0) = My.Resources.Strings.ShortContinuous
            myDR(1) = m_zaldatix.SelectedAnalysis.ShortSegmentLength.GetValue
            myDR(2) = m_zaldatix.SelectedAnalysis.ShortThreshold.GetValue
            myDR(3) = My.Resources.Strings.Histogram
            Dim myDR1 As DataRow = .Rows.Add
            myDR1(0) = My.Resources.Strings.LongContinuous
            myDR1(1) = m_zaldatix.SelectedAnalysis.LongSegmentLength.GetValue
            myDR1(2) = m_zaldatix.SelectedAnalysis.LongThreshold.GetValue
            myDR1(3) = My.Resources.Strings.Histogram
            Dim myDR2 As DataRow = .Rows.Add
            myDR2(0) = My.Resources.Strings.FixedInterval
            myDR2(1) = m_zaldatix.SelectedAnalysis.FixedSegmentLength.GetValue
            myDR2(2) = m_zaldatix.SelectedAnalysis.FixedThreshold.GetValue
            ' The fixed-interval row has no histogram inputs, so its Hist cell stays empty and its
            ' editor is removed in CustomRowCellEdit.
            myDR2(3) = String.Empty
        End With
        ' BeginDataUpdate and EndDataUpdate wrap the data-source swap and the caption changes so
        ' the view refreshes once; BestFitColumns then sizes the columns to the new captions,
        ' which put the unit on a second line.
        Me.grdRideQualityView.BeginDataUpdate()
        Me.grdRideQuality.DataSource = myDT
        colAnalysis.Caption = My.Resources.Strings.Analysis
        colBaselength.Caption = My.Resources.Strings.Baselength & LORDATIX.ControlChars.CrLf & m_zaldatix.SelectedAnalysis.ShortSegmentLength.Unit.ToString(LORDATIX.eUnitFormat.ShortNameParantheses)
        colHistogram.Caption = My.Resources.Strings.Histogram
        ' The threshold caption carries a unit only when the value has units, matching the
        ' unitless mask branch above.
        If m_zaldatix.SelectedAnalysis.ShortThreshold.HasUnits Then
            colThreshold.Caption = My.Resources.Strings.RQThreshold & LORDATIX.ControlChars.CrLf & m_zaldatix.SelectedAnalysis.ShortThreshold.Unit.ToString(LORDATIX.eUnitFormat.ShortNameParantheses)
        Else
            colThreshold.Caption = My.Resources.Strings.RQThreshold
        End If
        Me.grdRideQualityView.EndDataUpdate()
        Me.grdRideQualityView.BestFitColumns()
    End Sub

    ''' <summary>
    ''' Shows the comparison settings: the straightedge length is editable only for
    ''' RollingStraightedge, and the filter link is disabled for None. It sets AllowHandlers True on
    ''' exit whatever the caller had set, so controls a caller changes afterwards reach live
    ''' handlers.
    ''' </summary>
    Private Sub LoadComparison()
        AllowHandlers = False
        Me.txtStraightedgeLength.EditValue = m_zaldatix.ComparisonInputs.StraightedgeWheelbase.ToString() 'gives the unit symbol. 
        Me.txtStraightedgeLength.Enabled = (m_zaldatix.ComparisonInputs.ComparisonType.GetValue = ComparisonType.eComparisonType.RollingStraightedge)
        Me.lnkComparisonFilter.Text = m_zaldatix.ComparisonInputs.WavelengthFilter.ToString()
        Me.lnkComparisonFilter.Enabled = (m_zaldatix.ComparisonInputs.ComparisonType.GetValue <> ComparisonType.eComparisonType.None) 'no filters for none
        AllowHandlers = True
    End Sub

    ''' <summary>
    ''' Hands the analysis's SelectedProfiles to the selector, marks historical data as fixed and
    ''' reloads it, with handlers off so selection events raised while loading do not modify
    ''' m_zaldatix. Like LoadComparison, it leaves AllowHandlers True.
    ''' </summary>
    Private Sub LoadProfiles()
        AllowHandlers = False
        Me.ucProfiles.SuspendDataUpdates = True
        Me.ucProfiles.SelectedProfiles = m_zaldatix.SelectedProfiles
        Me.ucProfiles.IsHistoricalDataFixed = True
        Me.ucProfiles.LoadProfiles(False, False, True, False, True)
        AllowHandlers = True
    End Sub

    ''' <summary>
    ''' Opens the histogram dialog on the inputs of the focused row: row 0 uses the short inputs,
    ''' row 1 the long ones. Row 2 or any other handle leaves myHistInputs Nothing and nothing
    ''' happens. Only an OK result clears the analyses; once shown, the dialog is hidden and
    ''' disposed whatever the result.
    ''' </summary>
    Private Sub ShowHistogramInputs()
        Dim myHistInputs As frmHistogramInputs = Nothing
        Select Case Me.grdRideQualityView.FocusedRowHandle
            Case 0
                myHistInputs = New frmHistogramInputs(m_zaldatix.SelectedAnalysis.HistogramInputsShort)
            Case 1
                myHistInputs = New frmHistogramInputs(m_zaldatix.SelectedAnalysis.HistogramInputsLong)
        End Select
        If myHistInputs IsNot Nothing Then
            If myHistInputs.ShowDialog(Me.ParentForm) = DialogResult.OK Then
                m_zaldatix.ClearBGAnalysis()
                m_zaldatix.ClearAGAnalysis()
            End If
            myHistInputs.HideDialog()
            myHistInputs.Dispose()
        End If
    End Sub
#Region "Control events"
    ''' <summary>
    ''' Fits the Analysis column when the control first loads; LoadRideQuality refits all columns
    ''' each time it fills the grid.
    ''' </summary>
    Private Sub ucSAMInputs_Load(sender As Object, e As EventArgs) Handles Me.Load
        Me.colAnalysis.BestFit()
    End Sub

    ''' <summary>
    ''' Stores the checkbox state into ExcludeLeaveOuts, then clears both analyses.
    ''' </summary>
    Private Sub chkExcludeLeaveOuts_CheckedChanged(sender As Object, e As EventArgs) Handles chkExcludeLeaveOuts.CheckedChanged
        If AllowHandlers() Then ' block all event handlers
            Utils.AddTrace(Name, "Exlude leave outs", Me.chkExcludeLeaveOuts.Checked.ToString) 
            m_zaldatix.ExcludeLeaveOuts.SetValue(Me.chkExcludeLeaveOuts.Checked)
            m_zaldatix.ClearBGAnalysis()
            m_zaldatix.ClearAGAnalysis()
        End If
    End Sub

    ''' <summary>
    ''' Reads the enum from the selected item's Int32 value, not its text, stores it, then calls
    ''' LoadComparison so the length box and filter link match the new type; for example, choosing
    ''' RollingStraightedge enables the length box.
    ''' </summary>
    Private Sub ddComparisonType_SelectedIndexChanged(sender As Object, e As EventArgs) Handles ddComparisonType.SelectedIndexChanged
        If AllowHandlers() Then ' block all event handlers
            Utils.AddTrace(Name, Me.ddComparisonType.Name, Me.ddComparisonType.Text)

            Dim myNewValue As ComparisonType.eComparisonType = CType(Me.ddComparisonType.SelectedInt32Item().Value, ComparisonType.eComparisonType)
            m_zaldatix.ComparisonInputs.ComparisonType.SetValue(myNewValue)
            Me.LoadComparison()
            m_zaldatix.ClearBGAnalysis()
            m_zaldatix.ClearAGAnalysis()
        End If
    End Sub

    ''' <summary>
    ''' Writes an edited Baselength or RQ Index cell back to the analysis value chosen by row handle
    ''' (0 short, 1 long, 2 fixed); edits in other columns store nothing.
    ''' </summary>
    Private Sub grdRideQualityView_CellValueChanged(ByVal sender As Object, ByVal e As CellValueChangedEventArgs) Handles grdRideQualityView.CellValueChanged
        Dim newValue As Single
        If AllowHandlers() Then ' block all event handlers
            Utils.AddTrace(Name, "grdRideQualityView_CellValueChanged", Me.grdRideQualityView.FocusedColumn.Name & ": " & grdRideQualityView.GetRowCellValue(e.RowHandle, Me.colAnalysis).ToString & ": " & Me.grdRideQualityView.GetRowCellValue(e.RowHandle, e.Column).ToString)

            ' A cleared cell holds DBNull, which CSng cannot convert, so the handler returns
            ' without storing or clearing anything.
            If IsDBNull(grdRideQualityView.GetRowCellValue(e.RowHandle, e.Column)) Then Exit Sub
            newValue = CSng(grdRideQualityView.GetRowCellValue(e.RowHandle, e.Column))
            If (e.Column.Name = Me.colBaselength.Name) Then
                Select Case e.RowHandle
                    Case 0
                        m_zaldatix.SelectedAnalysis.ShortSegmentLength.SetValue(newValue)
                    Case 1
                        m_zaldatix.SelectedAnalysis.LongSegmentLength.SetValue(newValue)
                    Case 2
                        m_zaldatix.SelectedAnalysis.FixedSegmentLength.SetValue(newValue)
                End Select
            ElseIf (e.Column.Name = Me.colThreshold.Name) Then
                Select Case e.RowHandle
                    Case 0
                        m_zaldatix.SelectedAnalysis.ShortThreshold.SetValue(newValue)
                    Case 1
                        m_zaldatix.SelectedAnalysis.LongThreshold.SetValue(newValue)
                    Case 2
                        m_zaldatix.SelectedAnalysis.FixedThreshold.SetValue(newValue)
                End Select
            End If
            ' Clearing runs for any non-null edit, even when the column or row handle matches no
            ' case above.
            m_zaldatix.ClearBGAnalysis()
            m_zaldatix.ClearAGAnalysis()
        End If
    End Sub

    ''' <summary>
    ''' Colours every histogram cell blue, matching the link editor used on rows 0 and 1.
    ''' </summary>
    Private Sub grdRideQualityView_RowCellStyle(ByVal sender As Object, ByVal e As RowCellStyleEventArgs) Handles grdRideQualityView.RowCellStyle
        If (e.Column.Name = Me.colHistogram.Name) Then
            e.Appearance.ForeColor = Color.Blue
        End If
    End Sub

    ''' <summary>
    ''' Enter on a histogram cell opens the same dialog as clicking the link; on row 2,
    ''' ShowHistogramInputs does nothing.
    ''' </summary>
    Private Sub grdRideQualityView_KeyDown(ByVal sender As Object, ByVal e As KeyEventArgs) Handles grdRideQualityView.KeyDown
        If e.KeyCode = Keys.Enter AndAlso Me.grdRideQualityView.FocusedColumn.Name = Me.colHistogram.Name Then
            Me.ShowHistogramInputs()
        End If
    End Sub

    ''' <summary>
    ''' Parses the box text with CSng under the current culture and stores the result as the
    ''' wheelbase.
    ''' </summary>
    Private Sub txtStraightedgeLength_EditValueChanged(sender As Object, e As System.EventArgs) Handles txtStraightedgeLength.EditValueChanged
        If AllowHandlers() Then ' block all event handlers
            Utils.AddTrace(Name, "Straightedge length changed", Me.txtStraightedgeLength.Text) 
            m_zaldatix.ComparisonInputs.StraightedgeWheelbase.SetValue(CSng(Me.txtStraightedgeLength.Text))
            m_zaldatix.ClearBGAnalysis()
            m_zaldatix.ClearAGAnalysis()
        End If
    End Sub

    ''' <summary>
    ''' Passes the live WavelengthFilter to frmFilter along with the filter types it may offer, and
    ''' compares the filter's text before and after the dialog; only a changed text updates the link
    ''' caption and clears the analyses.
    ''' </summary>
    Private Sub lnkComparisonFilter_OpenLink(sender As Object, e As DevExpress.XtraEditors.Controls.OpenLinkEventArgs) Handles lnkComparisonFilter.OpenLink
        If AllowHandlers() Then ' block all event handlers
            Utils.AddTrace(Name, "Open comparison filter", String.Empty) 
            Dim myFilterForm As New frmFilter
            Dim myOld As String = Me.m_zaldatix.ComparisonInputs.WavelengthFilter.ToString
            myFilterForm.ShowDialog(Me.ParentForm(), m_zaldatix.ComparisonInputs.WavelengthFilter, {LORDATIX.WavelengthFilterType.eWavelengthFilterType.None, _
                                                                                                  LORDATIX.WavelengthFilterType.eWavelengthFilterType.Butterworth3Lowpass, _
                                                                                                  LORDATIX.WavelengthFilterType.eWavelengthFilterType.Butterworth3Highpass, _
                                                                                                  LORDATIX.WavelengthFilterType.eWavelengthFilterType.Butterworth4Bandpass, _
                                                                                                  LORDATIX.WavelengthFilterType.eWavelengthFilterType.MovingAverageLowpass, _
                                                                                                  LORDATIX.WavelengthFilterType.eWavelengthFilterType.MovingAverageHighpass, _
                                                                                                  LORDATIX.WavelengthFilterType.eWavelengthFilterType.MovingAverageBandpass})
            myFilterForm.Dispose()
            If myOld <> Me.m_zaldatix.ComparisonInputs.WavelengthFilter.ToString Then
                Me.lnkComparisonFilter.Text = Me.m_zaldatix.ComparisonInputs.WavelengthFilter.ToString()
                m_zaldatix.ClearBGAnalysis()
                m_zaldatix.ClearAGAnalysis()
            End If
        End If
    End Sub

    ''' <summary>
    ''' Runs for clicks on the link editor in histogram cells. It is not gated by AllowHandlers, and
    ''' the focused row picks which inputs open.
    ''' </summary>
    Private Sub lnkRQHistogram_OpenLink(sender As Object, e As DevExpress.XtraEditors.Controls.OpenLinkEventArgs) Handles lnkRQHistogram.OpenLink
        Utils.AddTrace(Name, "Display RQ Histogram", grdRideQualityView.GetRowCellValue(Me.grdRideQualityView.FocusedRowHandle, Me.colAnalysis).ToString())
        ShowHistogramInputs()
    End Sub

    Private Sub ddRQIndex_SelectedIndexChanged(sender As Object, e As EventArgs) Handles ddRQIndex.SelectedIndexChanged
        If AllowHandlers() Then ' block all event handlers
            Utils.AddTrace(Name, Me.ddRQIndex.Name, Me.ddRQIndex.Text)

            ' The grid and the profile list are rebuilt from m_zaldatix after the new index is
            ' stored.
            Dim myNewRQIndex As RQIndexType.eRQType = CType(Me.ddRQIndex.SelectedInt32Item().Value, RQIndexType.eRQType)
            m_zaldatix.RQIndex.SetValue(myNewRQIndex)
            LoadRideQuality()
            LoadProfiles()
            m_zaldatix.ClearBGAnalysis()
            m_zaldatix.ClearAGAnalysis()
        End If
    End Sub

    ''' <summary>
    ''' A selected record is added through AddSelection; a deselected one is removed by its FileKey
    ''' straight from SelectedProfiles, the same list LoadProfiles gives the selector.
    ''' </summary>
    Private Sub ucProfiles_SelectionAdded(ByVal pRecord As ProfileSelectorRecord) Handles ucProfiles.SelectionAdded
        If AllowHandlers() Then ' block all event handlers
            If pRecord.ProfileSelected Then
                m_zaldatix.AddSelection(pRecord.FileKey)
            Else
                m_zaldatix.SelectedProfiles.Remove(pRecord.FileKey)
            End If
            m_zaldatix.ClearBGAnalysis()
            m_zaldatix.ClearAGAnalysis()
        End If
    End Sub

    ''' <summary>
    ''' Other selection and filter changes in the selector store nothing here; they only clear both
    ''' analyses.
    ''' </summary>
    Private Sub ucProfiles_SelectionChanged() Handles ucProfiles.SelectionChanged
        If AllowHandlers() Then ' block all event handlers
            m_zaldatix.ClearBGAnalysis()
            m_zaldatix.ClearAGAnalysis()
        End If
    End Sub

    Private Sub ucProfiles_SelectionFilterChanged() Handles ucProfiles.SelectionFilterChanged
        If AllowHandlers() Then ' block all event handlers
            m_zaldatix.ClearBGAnalysis()
            m_zaldatix.ClearAGAnalysis()
        End If
    End Sub
#End Region
    Friend Sub FinishEditing()
        ' Closing the active editor posts the pending cell value, which raises CellValueChanged
        ' and stores the value in m_zaldatix.
        If Me.grdRideQuality.ContainsFocus Then Me.grdRideQualityView.CloseEditor()
    End Sub

    ''' <summary>
    ''' Blocks the editor only for the histogram cell of the fixed-interval row; the other cells of
    ''' row 2 and all cells of rows 0 and 1 stay editable.
    ''' </summary>
    Private Sub grdRideQualityView_ShowingEditor(sender As Object, e As ComponentModel.CancelEventArgs) Handles grdRideQualityView.ShowingEditor
        If Me.grdRideQualityView.FocusedRowHandle = 2 Then  'Third row which is Fixed Interval
            e.Cancel = (Me.grdRideQualityView.FocusedColumn.Name = Me.colHistogram.Name)
        End If
    End Sub

    ''' <summary>
    ''' Rows 0 and 1 get lnkRQHistogram as the histogram-cell editor, so clicks there raise its
    ''' OpenLink; row 2 gets none.
    ''' </summary>
    Private Sub grdRideQualityView_CustomRowCellEdit(sender As Object, e As CustomRowCellEditEventArgs) Handles grdRideQualityView.CustomRowCellEdit
        If e.Column.Name = Me.colHistogram.Name Then
            If e.RowHandle = 2 Then
                'clear cell editor. Shows unwanted "..." next to the text, when cursor enters the cell.
                e.RepositoryItem = Nothing
            Else
                e.RepositoryItem = Me.lnkRQHistogram
            End If
        End If
    End Sub

    ''' <summary>
    ''' After this, m_zaldatix is Nothing until the next UpdateData.
    ''' </summary>
    Friend Overrides Sub ClearData() 'when file is closed 
        ' The selector is cleared before the reference is dropped; UpdateLanguage tests for
        ' Nothing afterwards.
        Me.ucProfiles.ClearData()
        m_zaldatix = Nothing
    End Sub

    ''' <summary>
    ''' Rebuilds every control from the project's SmoothnessAssurance analysis; the CType cast
    ''' throws if that entry holds another type.
    ''' </summary>
    Friend Overrides Sub UpdateData() 'when file gets imported or loaded 
        AllowHandlers = False
        m_zaldatix = CType(ZaldaTix.Common.Application.Project.Analyses(AnalysisType.eAnalysisType.SmoothnessAssurance), ZaldaTix.Common.Analyses.SAM.Analysis)

        Me.txtRQBaselength.Mask.EditMask = "f3" ' less than 1 inch OR 1.0 mm makes no sense for SAM. it is wrong to set it to anything less than .000
        ' Example: two display digits give mask "f2;-f". The digit count is written with the
        ' invariant culture so that the locale cannot change the mask text.
        Me.txtStraightedgeLength.Properties.Mask.EditMask = "f" & CStr(m_zaldatix.ComparisonInputs.StraightedgeWheelbase.DisplayFormat.NumberDecimalDigits.ToString(Globalization.CultureInfo.InvariantCulture)) & ";-f"

        ' Each list is cleared before its items are added, so repeated UpdateData calls do not
        ' duplicate entries; SetCurrentItem runs only after all four items exist.
        Me.ddRQIndex.Properties.Items.Clear() 
        Me.ddRQIndex.AddItem(RQIndexType.ToString(RQIndexType.eRQType.IRI), RQIndexType.eRQType.IRI)
        Me.ddRQIndex.AddItem(RQIndexType.ToString(RQIndexType.eRQType.HRI), RQIndexType.eRQType.HRI)
        Me.ddRQIndex.AddItem(RQIndexType.ToString(RQIndexType.eRQType.MRI), RQIndexType.eRQType.MRI)
        Me.ddRQIndex.AddItem(RQIndexType.ToString(RQIndexType.eRQType.RN), RQIndexType.eRQType.RN)
        Me.ddRQIndex.SetCurrentItem(m_zaldatix.RQIndex.GetValue())
        ' Must run after m_zaldatix is assigned, because both loaders read from it.
        LoadRideQuality()
        LoadProfiles()

        ' Same pattern for comparison types: four items, then the stored value is selected.
        Me.ddComparisonType.Properties.Items.Clear()
        Me.ddComparisonType.AddItem(ComparisonType.ToString(ComparisonType.eComparisonType.None), ComparisonType.eComparisonType.None)
        Me.ddComparisonType.AddItem(ComparisonType.ToString(ComparisonType.eComparisonType.Profilograph), ComparisonType.eComparisonType.Profilograph)
        Me.ddComparisonType.AddItem(ComparisonType.ToString(ComparisonType.eComparisonType.RawProfile), ComparisonType.eComparisonType.RawProfile) 
        Me.ddComparisonType.AddItem(ComparisonType.ToString(ComparisonType.eComparisonType.RollingStraightedge), ComparisonType.eComparisonType.RollingStraightedge)
        Me.ddComparisonType.SetCurrentItem(m_zaldatix.ComparisonInputs.ComparisonType.GetValue()) 
        ' LoadComparison sets this text again through EditValue, using the same string.
        Me.txtStraightedgeLength.Text = m_zaldatix.ComparisonInputs.StraightedgeWheelbase.ToString() 
        LoadComparison()

        ' Runs after LoadComparison has already set AllowHandlers True, so a change of Checked
        ' here reaches chkExcludeLeaveOuts_CheckedChanged.
        Me.chkExcludeLeaveOuts.Checked = m_zaldatix.ExcludeLeaveOuts.GetValue
        AllowHandlers = True
        ' UpdateLanguage runs last and calls LoadRideQuality again, so the grid is built twice per
        ' UpdateData.
        UpdateLanguage()
    End Sub

    ''' <summary>
    ''' Reapplies the resource texts, and also rebuilds the grid, because its column captions come
    ''' from resources combined with units.
    ''' </summary>
    Friend Overrides Sub UpdateLanguage()
        Me.ucProfiles.UpdateLanguage()
        chkExcludeLeaveOuts.Text = My.Resources.Strings.ExcludeLeaveOuts
        lblRQIndex.Text = My.Resources.Strings.RQIndex
        grpRideQuality.Text = My.Resources.Strings.AnalysisRideQuality
        grpComparison.Text = My.Resources.Strings.Comparison
        lblComparisonType.Text = My.Resources.Strings.ComparisonType
        ' These texts need units from m_zaldatix, so they are skipped while no analysis is loaded.
        If m_zaldatix IsNot Nothing Then
            lblComparisonFilter.Text = My.Resources.Strings.Filter
            lblStraightedgeLength.Text = My.Resources.Strings.StraightEdgeLength & m_zaldatix.ComparisonInputs.StraightedgeWheelbase.Unit.ToString(eUnitFormat.ShortNameSpaceAndParantheses)
            LoadRideQuality()
        End If
        ' Accessibility names copy the label texts, so these lines must follow the label updates;
        ' while no analysis is loaded, lblStraightedgeLength keeps its previous text.
        Me.ddRQIndex.AccessibilityObject.Name = Me.lblRQIndex.Text
        Me.ddComparisonType.AccessibilityObject.Name = Me.lblComparisonType.Text
        Me.txtStraightedgeLength.AccessibilityObject.Name = Me.lblStraightedgeLength.Text
    End Sub
End Class
End Namespace
