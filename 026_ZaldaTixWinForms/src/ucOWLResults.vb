' Shows the results of the OWL analysis in two linked charts and one or two result grids.
' UpdateData reads the analysis from the current project. It draws the continuous chart, and the
' comparison chart too when comparison is enabled. It then fills the before-grinding grid, and the
' after-grinding grid if the analysis is ground. The chart event handlers mirror scroll and zoom
' between the two charts, and the shared _ignoreScroll flag keeps a change pushed into one chart
' from echoing back into the other.
Imports ZaldaTix.Common.AnalysisType
Imports LORDATIX.UI.Win

Namespace ZaldaTix.WinForms
Friend NotInheritable Class ucOWLResults
    Inherits IContentControl

#Region " Member Fields "

    ' Disable scroll sync
    Private _ignoreScroll As Boolean

    ' Loaded analysis
    Private _analysis As Common.Analyses.OWL.Analysis

#End Region

#Region " Initialization "

    Public Sub New()
        InitializeComponent()
    End Sub

    Private Sub ucOWLResults_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        ' Drawing is off while synchronizing is switched on, and chartComparison_SyncChanged
        ' returns early whenever GetDrawStatus is false, so a sync event raised here adds no zoom
        ' level.
        SetDrawStatus(False)
        chartComparison.Synchronizing = True
        SetDrawStatus(True)
    End Sub

#End Region

#Region " Chart Events "

    Private Sub chartComparison_DrawChartForPrinting(ByVal sender As ChartEx) Handles chartComparison.DrawChartForPrinting
        ' Printing redraws the comparison into the print chart, and the last argument differs from
        ' the on-screen call in UpdateData.
        Win.Analyses.OWL.Charts.DrawComparison(sender, True, True)
    End Sub

    Private Sub chartComparison_ScrollXChanged(lo As Integer) Handles chartComparison.ScrollXChanged
        ' The flag is set around SetScrollX so that chartContinuous_ScrollXChanged, which checks
        ' it, does not scroll this chart back.
        If Not chartComparison.ShowZoom OrElse _ignoreScroll Then Return

        _ignoreScroll = True
        chartContinuous.SetScrollX(lo)
        _ignoreScroll = False
    End Sub

    Private Sub chartComparison_SetDefaultZoom() Handles chartComparison.SetDefaultZoom
        ' Both axes go back to automatic limits, so the default zoom fits the plotted data.
        chartComparison.Chart.ChartArea.AxisX.AutoMin = True
        chartComparison.Chart.ChartArea.AxisX.AutoMax = True
        chartComparison.Chart.ChartArea.AxisY.AutoMin = True
        chartComparison.Chart.ChartArea.AxisY.AutoMax = True
    End Sub

    Private Sub chartComparison_SyncChanged() Handles chartComparison.SyncChanged
        If Not GetDrawStatus() OrElse Not chartComparison.ShowZoom Then Return

        _ignoreScroll = True

        ' The comparison chart takes the continuous chart's X range and keeps its own Y range. For
        ' example, if the continuous chart shows 100 to 250, the comparison chart also shows 100
        ' to 250 on X.
        chartComparison.AddZoomLevel(chartContinuous.Chart.ChartArea.AxisX.Min, _
                                     chartContinuous.Chart.ChartArea.AxisX.Max, _
                                     chartComparison.Chart.ChartArea.AxisY.Min, _
                                     chartComparison.Chart.ChartArea.AxisY.Max
                                     )

        _ignoreScroll = False
    End Sub

    Private Sub chartComparison_ViewChanged(ByVal lo As Double, ByVal hi As Double) Handles chartComparison.ViewChanged
        If Not chartComparison.ShowZoom OrElse _ignoreScroll Then Return

        _ignoreScroll = True
        ' The continuous chart zooms to lo..hi on X and keeps its current Y limits.
        chartContinuous.AddZoomLevel(lo, _
                                     hi, _
                                     chartContinuous.Chart.ChartArea.AxisY.Min, _
                                     chartContinuous.Chart.ChartArea.AxisY.Max
                                     )
        _ignoreScroll = False
    End Sub

    Private Sub chartContinuous_DrawChartForPrinting(ByVal sender As ChartEx) Handles chartContinuous.DrawChartForPrinting
        Win.Analyses.OWL.Charts.DrawWIMChart(sender, True)
    End Sub

    Private Sub chartContinuous_ScrollXChanged(lo As Integer) Handles chartContinuous.ScrollXChanged
        ' Unlike the comparison handler, this one also needs ShowComparison, because the
        ' comparison chart is hidden when that is off.
        If Not chartComparison.ShowZoom OrElse Not _analysis.ShowComparison.GetValue Then Return
        If _ignoreScroll Then Return

        _ignoreScroll = True
        chartComparison.SetScrollX(lo)
        _ignoreScroll = False

    End Sub

    Private Sub chartContinuous_SetDefaultZoom() Handles chartContinuous.SetDefaultZoom
        chartContinuous.Chart.ChartArea.AxisX.AutoMin = True
        chartContinuous.Chart.ChartArea.AxisX.AutoMax = True
        chartContinuous.Chart.ChartArea.AxisY.AutoMin = True
        chartContinuous.Chart.ChartArea.AxisY.AutoMax = True
    End Sub

    Private Sub chartContinuous_ViewChanged(ByVal lo As Double, ByVal hi As Double) Handles chartContinuous.ViewChanged
        ' This also checks _analysis, because the view can change before UpdateData runs or after
        ' ClearData.
        If Not (chartComparison.ShowZoom AndAlso _analysis IsNot Nothing AndAlso _analysis.ShowComparison.GetValue) Then Exit Sub
        If _ignoreScroll Then Exit Sub

        _ignoreScroll = True

        ' Painting is suspended during the zoom change and resumed afterward, so the chart
        ' repaints once.
        chartComparison.Chart.SuspendPainting()

        chartComparison.AddZoomLevel(lo, _
                                     hi, _
                                     chartComparison.Chart.ChartArea.AxisY.Min, _
                                     chartComparison.Chart.ChartArea.AxisY.Max
                                     )

        chartComparison.Chart.ResumePainting()

        _ignoreScroll = False

    End Sub

#End Region

#Region " Main View Code (Loading and Filling Data) "

    Friend Overrides Sub ClearData()
        ' With _analysis cleared, UpdateLanguage returns early until UpdateData runs again.
        _analysis = Nothing

        chartContinuous.Clear()
        chartComparison.Clear()
    End Sub

    Friend Overrides Sub UpdateData()
        ' DirectCast throws if the project's OWL entry is not this analysis type.
        _analysis = DirectCast(Common.Application.Project.Analyses(eAnalysisType.OWL), Common.Analyses.OWL.Analysis)

        If _analysis.Analyzed Then
            Win.Analyses.OWL.Charts.DrawWIMChart(chartContinuous.Chart, False)
            chartContinuous.ShowZoom = True

            Dim min As Double = chartContinuous.Chart.ChartArea.AxisX.Min
            Dim max As Double = chartContinuous.Chart.ChartArea.AxisX.Max

            If _analysis.ShowComparison.GetValue Then
                ' The continuous chart spans one row when the comparison chart shares the table,
                ' and both rows when it does not.
                tblCharts.SetRowSpan(chartContinuous, 1)

                chartComparison.Visible = True

                Win.Analyses.OWL.Charts.DrawComparison(chartComparison.Chart, True, False)

                chartComparison.ShowZoom = True

                ' Both charts get the union of their X ranges. For example, 0–500 and 100–600 give
                ' 0–600, so both zoom histories start on the same span.
                min = Math.Min(min, chartComparison.Chart.ChartArea.AxisX.Min)
                max = Math.Max(max, chartComparison.Chart.ChartArea.AxisX.Max)
                chartComparison.ResetZoomHistory(min, max)
            Else
                chartComparison.Visible = False
                tblCharts.SetRowSpan(chartContinuous, 2)
            End If

            chartContinuous.ResetZoomHistory(min, max)

            'populate table
            Dim datatable As DataTable

            ' BeginUpdate and EndUpdate bracket the rebuild, and BestFitColumns runs after
            ' EndUpdate so it measures the filled columns.
            grdBeforeGrindingView.BeginUpdate()

            ' CrLf is passed as the line separator for multi-line cell text.
            datatable = Common.Analyses.OWL.Tables.CreateResultsTable(_analysis, _analysis.BeforeGrindingResults, LORDATIX.ControlChars.CrLf)
            grdBeforeGrinding.DataSource = datatable
            grdBeforeGrindingView.PopulateColumns()
            grdBeforeGrinding.UpdateColumnFormats()

            grdBeforeGrindingView.EndUpdate()
            grdBeforeGrindingView.BestFitColumns()

            ' The after-grinding grid is shown only for a ground analysis. Otherwise the before
            ' grid takes both rows.
            If _analysis.Ground Then

                tblGrids.SetRowSpan(grpBefore, 1)
                grpAfter.Visible = True
                grdAfterGrindingView.BeginUpdate()

                datatable = Common.Analyses.OWL.Tables.CreateResultsTable(_analysis, _analysis.AfterGrindingResults, LORDATIX.ControlChars.CrLf)
                grdAfterGrinding.DataSource = datatable
                grdAfterGrindingView.PopulateColumns()
                grdAfterGrinding.UpdateColumnFormats()

                grdAfterGrindingView.EndUpdate()
                grdAfterGrindingView.BestFitColumns()
            Else
                grpAfter.Visible = False
                tblGrids.SetRowSpan(grpBefore, 2)
            End If

        End If

        ' This runs even when the analysis is not analyzed, so the captions are still set.
        UpdateLanguage()
    End Sub

    Friend Overrides Sub UpdateLanguage()
        If _analysis Is Nothing Then Return

        ' The before group is captioned with the NoGrinding string.
        grpBefore.Text = Languages.My.Resources.Strings.NoGrinding

        grpAfter.Text = Languages.My.Resources.Strings.AfterGrinding

        chartContinuous.UpdateStrings()
        chartComparison.UpdateStrings()
    End Sub

#End Region

End Class
End Namespace
