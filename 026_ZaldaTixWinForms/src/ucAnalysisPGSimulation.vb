' Shows profilograph simulation results for the current project in a chart and a grid. UpdateData
' redraws the chart, then rebuilds the grid from a results table only when the analysis has been
' run, while ClearData empties both. The print handler draws through the same chart routine,
' passing True instead of False.
Imports ZaldaTix.Common.Analyses.PG
Imports ZaldaTix.Win.Analyses.PG

Namespace ZaldaTix.WinForms
Friend NotInheritable Class ucAnalysisPGSimulation
    Inherits ZaldaTix.WinForms.IContentControl

    Public Sub New()

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
    End Sub


    Private Sub chartResults_DrawChartForPrinting(e As LORDATIX.UI.Win.ChartEx) Handles chartResults.DrawChartForPrinting
        ZaldaTix.Win.Analyses.PG.Charts.DrawChart(e, True)
    End Sub


    Friend Overrides Sub ClearData()
        grdResults.DataSource = Nothing
        chartResults.Clear()
    End Sub


    Friend Overrides Sub UpdateData()
        Dim analysis As ZaldaTix.Common.Analyses.PG.Analysis = ZaldaTix.Common.Application.Project.Analyses(ZaldaTix.Common.AnalysisType.eAnalysisType.Profilograph)

        'Update chart
        ZaldaTix.Win.Analyses.PG.Charts.DrawChart(chartResults.GetChart, False)

        ' The grid's source and columns are replaced inside this update block so the view is not
        ' refreshed partway through.
        grdResultsView.BeginDataUpdate()

        'Update grid
        grdResults.DataSource = Nothing
        ' Old columns are dropped so PopulateColumns builds them from the new table; when there
        ' are no results, the grid is left without columns.
        grdResultsView.Columns.Clear()
        If analysis.Analyzed Then
            chartResults.UpdateDefaultAxisRanges(True)

            grdResults.DataSource = ZaldaTix.Common.Analyses.PG.Tables.CreateSimulationResultsTable(analysis, LORDATIX.ControlChars.CrLf)
            grdResultsView.PopulateColumns()

            ' Make sure the first columns are the station and the ground line
            grdResultsView.Columns(0).Fixed = DevExpress.XtraGrid.Columns.FixedStyle.Left
            grdResultsView.Columns(1).Fixed = DevExpress.XtraGrid.Columns.FixedStyle.Left

        End If
        For Each col As DevExpress.XtraGrid.Columns.GridColumn In grdResultsView.Columns
            col.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Far
        Next

        grdResultsView.EndDataUpdate()
        ' Column widths are fitted after the update ends, so they are measured against the loaded
        ' rows.
        grdResultsView.BestFitColumns()

        analysis = Nothing

    End Sub
    Friend Overrides Sub UpdateLanguage()
        chartResults.UpdateStrings()
    End Sub
End Class
End Namespace
