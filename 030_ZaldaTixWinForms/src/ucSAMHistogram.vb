' Shows the smoothness assurance analysis of the current project as before-and-after histograms
' for one continuous type and result item. The view has two charts, summaries of percent and
' distance failed, and a results grid. UpdateData stores the chosen type and item, reads the
' analysis, fills the summaries and charts, and binds the grid; the after side appears only when
' the analysis reports Grinded. The two print handlers read the analysis again using the stored
' type and item, so UpdateData must run before printing. ClearData empties the charts and grid,
' and UpdateLanguage refreshes captions and accessible names.
Imports System.Windows.Forms
Imports LORDATIX.UI.Win
Imports ZaldaTix.Common
Imports ZaldaTix.Common.Analyses.SAM

Friend NotInheritable Class ucSAMHistogram
    Inherits IContentControl
#Region "· Properties ·"

    ''' <summary>
    ''' Set by UpdateData and read by both print handlers; only LongContinuous and ShortContinuous
    ''' pick inputs, so any other value leaves the printed chart undrawn.
    ''' </summary>
    Private Property ContinuousType As eContinuousType
    Private Property ItemNumber As eSAMResultItemNumber

#End Region ' Private properties

#Region "· Public methods ·"

    Public Sub New()

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.

    End Sub

    ''' <summary>
    ''' Print counterpart of the after chart: passes True to RQContinuous, the same flag UpdateData
    ''' uses for after-grinding results, and True as the last DrawHistogram argument, matching how
    ''' UpdateData draws chartAfter. Returns without drawing when the project has no analysis of
    ''' this type.
    ''' </summary>
    Private Sub chartAfter_DrawChartForPrinting(aoChart As ChartEx) Handles chartAfter.DrawChartForPrinting
        Dim analysis As ZaldaTix.Common.Analyses.SAM.Analysis = Workspace.Project.Analyses(eAnalysisType.SmoothnessAssurance) : If analysis Is Nothing Then Return
        Dim results = analysis.Results.RQContinuous(ItemNumber, True, ContinuousType)
        If ContinuousType = eContinuousType.LongContinuous Then
            Reports.Analyses.SAM.Charts.DrawHistogram(aoChart, True, analysis.SelectedLongContinuous, results.HistogramResults, True)
        ElseIf ContinuousType = eContinuousType.ShortContinuous Then
            Reports.Analyses.SAM.Charts.DrawHistogram(aoChart, True, analysis.SelectedShortContinuous, results.HistogramResults, True)
        End If
    End Sub

    ''' <summary>
    ''' Same as the after handler but with False in both places, matching the no-grinding results
    ''' and drawing that UpdateData uses for chartBefore.
    ''' </summary>
    Private Sub chartBefore_DrawChartForPrinting(aoChart As ChartEx) Handles chartBefore.DrawChartForPrinting
        Dim analysis As ZaldaTix.Common.Analyses.SAM.Analysis = Workspace.Project.Analyses(eAnalysisType.SmoothnessAssurance) : If analysis Is Nothing Then Return
        Dim results = analysis.Results.RQContinuous(ItemNumber, False, ContinuousType)
        If ContinuousType = eContinuousType.LongContinuous Then
            Reports.Analyses.SAM.Charts.DrawHistogram(aoChart, True, analysis.SelectedLongContinuous, results.HistogramResults, False)
        ElseIf ContinuousType = eContinuousType.ShortContinuous Then
            Reports.Analyses.SAM.Charts.DrawHistogram(aoChart, True, analysis.SelectedShortContinuous, results.HistogramResults, False)
        End If
    End Sub

    Public Overrides Sub ClearData()
        Me.chartBefore.Clear()
        Me.chartAfter.Clear()
        Me.grdResults.DataSource = Nothing
    End Sub

    ''' <summary>
    ''' Both charts are cleared, but the text boxes and grid are only rewritten when the analysis is
    ''' Analyzed, so otherwise they keep whatever an earlier call put there.
    ''' </summary>
    Public Sub UpdateData(aiContinuousType As eContinuousType,
                          aiItemNumber As eSAMResultItemNumber)
        Dim analysis As ZaldaTix.Common.Analyses.SAM.Analysis = Workspace.Project.Analyses(eAnalysisType.SmoothnessAssurance)
        Dim reportResults As HistogramResults = Nothing
        Dim afterReportResults As HistogramResults = Nothing
        Dim oInputs As RideQualityInputs = Nothing
        ItemNumber = aiItemNumber
        ContinuousType = aiContinuousType
        ' oInputs stays Nothing for any other continuous type and is passed on to the chart and
        ' table builders as is.
        If ContinuousType = eContinuousType.LongContinuous Then
            oInputs = analysis.SelectedLongContinuous
        ElseIf ContinuousType = eContinuousType.ShortContinuous Then
            oInputs = analysis.SelectedShortContinuous
        End If
        Me.chartBefore.Clear()
        Me.chartAfter.Clear()

        If analysis.Analyzed Then
            reportResults = analysis.Results.RQContinuous(aiItemNumber, False, ContinuousType).HistogramResults
            ' The caption is followed by the long unit name in parentheses, so the label follows
            ' the unit of TotalDistanceBad rather than a fixed unit.
            lblBeforeDistance.Text = Languages.Strings.HistogramDistanceFailed &
                            reportResults.TotalDistanceBad.Unit.ToString(LORDATIX.Units.UnitFormat.LongNameSpaceAndParantheses)
            txtBeforePercent.Text = reportResults.TotalPercentBad.ToString()
            txtBeforeDistance.Text = reportResults.TotalDistanceBad.ToString()

            If analysis.Grinded Then
                afterReportResults = analysis.Results.RQContinuous(Me.ItemNumber, True, ContinuousType).HistogramResults
                Me.lblAfter.Visible = True
                Me.lblAfterDistance.Text = Languages.Strings.HistogramDistanceFailed &
                                           afterReportResults.TotalDistanceBad.Unit.ToString(LORDATIX.Units.UnitFormat.LongNameSpaceAndParantheses)
                Me.lblAfterPercent.Visible = True
                Me.txtAfterPercent.Visible = True
                Me.lblAfterDistance.Visible = True
                Me.txtAfterDistance.Visible = True
                ' With grinding, the before and after charts each take one column of tblCharts;
                ' the else branch instead lets the before chart span both columns while the after
                ' chart is hidden.
                Me.tblCharts.SetColumnSpan(chartBefore, 1)
                Me.chartAfter.Visible = True
                Reports.Analyses.SAM.Charts.DrawHistogram(chartBefore.Chart, False, oInputs, reportResults, False)
                Reports.Analyses.SAM.Charts.DrawHistogram(chartAfter.Chart, False, oInputs, afterReportResults, True)
                txtAfterPercent.Text = afterReportResults.TotalPercentBad.ToString()
                txtAfterDistance.Text = afterReportResults.TotalDistanceBad.ToString()
            Else
                Me.lblAfter.Visible = False
                Me.lblAfterPercent.Visible = False
                Me.txtAfterPercent.Visible = False
                Me.lblAfterDistance.Visible = False
                Me.txtAfterDistance.Visible = False
                Me.chartAfter.Visible = False
                Me.tblCharts.SetColumnSpan(chartBefore, 2)
                Reports.Analyses.SAM.Charts.DrawHistogram(chartBefore.Chart, False, oInputs, reportResults, False)
            End If

            ' BeginUpdate and EndUpdate keep the view from redrawing during the rebuild. Columns
            ' are cleared first so they come from the new table rather than from a previous
            ' binding. afterReportResults is still Nothing here when the analysis is not Grinded.
            Me.gvResults.BeginUpdate()
            Me.gvResults.Columns.Clear()
            Me.grdResults.DataSource = Reports.Analyses.SAM.Tables.CreateHistogramTable(oInputs, reportResults, afterReportResults, vbCrLf)
            Me.grdResults.UpdateColumnFormats()
            ' Right-aligns the cells of every generated column before widths are fitted.
            For Each oColumn As DevExpress.XtraGrid.Columns.GridColumn In Me.gvResults.Columns : oColumn.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Far : Next
            Me.gvResults.BestFitColumns()
            Me.gvResults.EndUpdate()
        End If
    End Sub

    Public Overrides Sub UpdateLanguage()
        Me.lblBefore.Text = Languages.Strings.NoGrinding
        Me.lblBeforePercent.Text = Languages.Strings.HistogramPercentFailed
        Me.lblAfter.Text = Languages.Strings.AfterGrinding
        Me.lblAfterPercent.Text = Languages.Strings.HistogramPercentFailed
        chartBefore.UpdateStrings()
        chartAfter.UpdateStrings()

        ' The accessible names copy the label texts, so the distance boxes include the unit only
        ' after UpdateData has set those labels.
        Me.txtAfterDistance.AccessibilityObject.Name = Me.lblAfterDistance.Text
        Me.txtAfterPercent.AccessibilityObject.Name = Me.lblAfterPercent.Text
        Me.txtBeforeDistance.AccessibilityObject.Name = Me.lblBeforeDistance.Text
        Me.txtBeforePercent.AccessibilityObject.Name = Me.lblBeforePercent.Text
    End Sub

#End Region ' Public methods

End Class
