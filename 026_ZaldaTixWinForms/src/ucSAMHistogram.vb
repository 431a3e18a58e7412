' A user control that shows the smoothness analysis histograms for one side and result item, with
' the percentage and distance that failed, for before grinding and, if grinding was done, after
' it. UpdateData stores the selection in SideType and ResultNumber, fills the text boxes, switches
' the layout between one and two charts, draws the histograms and rebuilds the results grid. The
' print handlers redraw from those stored properties, so they match the screen only after
' UpdateData has run. ClearData empties both charts and the grid, and UpdateLanguage refreshes
' label texts and accessibility names.
Imports LORDATIX
Imports System.ComponentModel
Imports ZaldaTix.Common
Imports Strings = My.Resources.Strings
Imports ZaldaTix.Common.Analyses.SAM
Imports ZaldaTix.Win.Analyses


Namespace ZaldaTix.WinForms
Friend NotInheritable Class ucSAMHistogram
    Inherits IContentControl

    Public Sub New()

        ' This call is required by the Windows Form Designer.
        Me.InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.

    End Sub

    ''' <summary>
    ''' Hold the selection from the last UpdateData call so the print handlers can redraw the same
    ''' histograms.
    ''' </summary>
    Private Property SideType As eContinuousType
    Private Property ResultNumber As eSAMResultItemNumber

    ''' <summary>
    ''' Prints the after-grinding chart, passing True as the last argument just as the on-screen
    ''' draw of chartAfter does, and True as the second argument where UpdateData passes False.
    ''' </summary>
    Private Sub chartAfter_DrawChartForPrinting(chart As LORDATIX.UI.Win.ChartEx) Handles chartAfter.DrawChartForPrinting
        Dim analysis = CType(Application.Project.Analyses(AnalysisType.eAnalysisType.SmoothnessAssurance), SAM.Analysis)
        SAM.Charts.DrawHistogram(chart, True, analysis, SideType, ResultNumber, True)
    End Sub

    Private Sub chartBefore_DrawChartForPrinting(chart As LORDATIX.UI.Win.ChartEx) Handles chartBefore.DrawChartForPrinting
        Dim analysis = CType(Application.Project.Analyses(AnalysisType.eAnalysisType.SmoothnessAssurance), SAM.Analysis)
        SAM.Charts.DrawHistogram(chart, True, analysis, SideType, ResultNumber, False)
    End Sub

    Friend Overrides Sub ClearData()
        Me.chartBefore.Clear()
        Me.chartAfter.Clear()
        Me.grdResults.DataSource = Nothing
    End Sub

    ''' <summary>
    ''' When the analysis has not been analyzed, only the charts are cleared, and the text boxes,
    ''' labels and grid keep their earlier contents.
    ''' </summary>
    Friend Sub UpdateData(continuousType As eContinuousType, resultType As eSAMResultItemNumber)
        Me.SideType = continuousType
        Me.ResultNumber = resultType
        Me.chartBefore.Clear()
        Me.chartAfter.Clear()

        Dim analysis = CType(Application.Project.Analyses(AnalysisType.eAnalysisType.SmoothnessAssurance), SAM.Analysis)
        If analysis.Analyzed Then
            ' The distance label is the failed-distance text followed by the unit's long name in
            ' parentheses, so it follows whatever unit the results carry.
            Dim before As HistogramResults
            Dim after As HistogramResults
            before = analysis.Results.RQContinuous(resultType, False, SideType).HistogramResults

            'Update the Histogram results
            'Don't show "HistogramDistanceFailedInches" or "HistogramDistanceFailedMiles"
            'Do show "HistogramDistanceFailedIn", "HistogramDistanceFailedMi", "HistogramDistanceFailedMm", or whatever.
            Me.lblBeforeDistance.Text = Strings.HistogramDistanceFailed & before.TotalDistanceBad.Unit.ToString(eUnitFormat.LongNameSpaceAndParantheses)
            Me.txtBeforePercent.Text = before.TotalPercentBad.ToString
            Me.txtBeforeDistance.Text = before.TotalDistanceBad.ToString

            ' Without grinding there are no after results, so every after control is hidden
            ' instead of left showing stale values.
            If analysis.Grinded Then
                after = analysis.Results.RQContinuous(ResultNumber, True, SideType).HistogramResults
                Me.lblAfter.Visible = True
                Me.lblAfterDistance.Text = Strings.HistogramDistanceFailed & after.TotalDistanceBad.Unit.ToString(eUnitFormat.LongNameSpaceAndParantheses)
                Me.lblAfterPercent.Visible = True
                Me.txtAfterPercent.Visible = True
                Me.lblAfterDistance.Visible = True
                Me.txtAfterDistance.Visible = True
                ' The before chart takes one of the two table columns so the after chart fits
                ' beside it; the else branch spans it over both.
                Me.tblCharts.SetColumnSpan(chartBefore, 1)
                Me.chartAfter.Visible = True
                SAM.Charts.DrawHistogram(chartBefore.ChartEx, False, analysis, SideType, ResultNumber, False)
                SAM.Charts.DrawHistogram(chartAfter.ChartEx, False, analysis, SideType, ResultNumber, True)
                Me.txtAfterPercent.Text = after.TotalPercentBad.ToString
                Me.txtAfterDistance.Text = after.TotalDistanceBad.ToString
            Else
                Me.lblAfter.Visible = False
                Me.lblAfterPercent.Visible = False
                Me.txtAfterPercent.Visible = False
                Me.lblAfterDistance.Visible = False
                Me.txtAfterDistance.Visible = False
                Me.chartAfter.Visible = False
                Me.tblCharts.SetColumnSpan(chartBefore, 2)
                SAM.Charts.DrawHistogram(chartBefore.ChartEx, False, analysis, SideType, ResultNumber, False)
            End If

            'Put the table data in the DataGrid
            Me.gvResults.BeginUpdate()
            ' Columns are cleared before the new data source is bound, so none from the previous
            ' table are kept.
            Me.gvResults.Columns.Clear()
            Me.grdResults.DataSource = Tables.CreateHistogramTable(analysis, Me.SideType, ResultNumber, CrLf)
            Me.grdResults.UpdateColumnFormats()

            ' Right-aligns every cell in the freshly generated columns.
            For Each col As DevExpress.XtraGrid.Columns.GridColumn In gvResults.Columns
                col.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Far
            Next

            ' Fitting the column widths inside BeginUpdate and EndUpdate means the grid repaints
            ' only once.
            Me.gvResults.BestFitColumns()
            Me.gvResults.EndUpdate()
        End If
    End Sub

    Friend Overrides Sub UpdateLanguage()
        Me.lblBefore.Text = Strings.NoGrinding
        Me.lblBeforePercent.Text = Strings.HistogramPercentFailed
        Me.lblAfter.Text = Strings.AfterGrinding
        Me.lblAfterPercent.Text = Strings.HistogramPercentFailed
        Me.chartBefore.UpdateStrings()
        Me.chartAfter.UpdateStrings()
        ' The distance labels are set by UpdateData, so these accessibility names use the text
        ' from the most recent UpdateData call.
        Me.txtAfterDistance.AccessibilityObject.Name = Me.lblAfterDistance.Text
        Me.txtAfterPercent.AccessibilityObject.Name = Me.lblAfterPercent.Text
        Me.txtBeforeDistance.AccessibilityObject.Name = Me.lblBeforeDistance.Text
        Me.txtBeforePercent.AccessibilityObject.Name = Me.lblBeforePercent.Text
    End Sub

End Class
End Namespace
