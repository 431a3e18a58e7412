' Shows the profilograph simulation results as a chart and a grid. No state is kept between calls,
' because UpdateData fetches the analysis from the workspace each time. The chart is always
' redrawn, but the grid is filled only once the analysis has run.
Imports ZaldaTix.Common
Imports ZaldaTix.Common.Analyses.PG
Imports ZaldaTix.Reports.Analyses.PG
Imports ZaldaTix.Reports.Analyses.PG.Charts
Imports ZaldaTix.Reports.Analyses.PG.Tables

Friend NotInheritable Class ucAnalysisPGSimulation
    Inherits IContentControl

#Region " Form Control "
    Public Sub New()

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

    End Sub
    ''' <summary>
    ''' Shared, because it only calls DrawChart with the printing flag and touches no instance
    ''' state.
    ''' </summary>
    Private Shared Sub chartResults_DrawChartForPrinting(aoChart As LORDATIX.UI.Win.ChartEx) Handles chartResults.DrawChartForPrinting
        DrawChart(aoChart, True)
    End Sub
#End Region

#Region " IContentControl Members "
    Public Overrides Sub ClearData()
        grdResults.DataSource = Nothing
        chartResults.Clear()
    End Sub

    Public Overrides Sub UpdateData()
        Dim loAnalysis As ZaldaTix.Common.Analyses.PG.Analysis = CType(Workspace.Project.Analyses(eAnalysisType.Profilograph), ZaldaTix.Common.Analyses.PG.Analysis)

        DrawChart(chartResults.Chart, False)

        ' The grid is emptied first, so it stays blank when the analysis has not run.
        grdResultsView.BeginDataUpdate()

        grdResults.DataSource = Nothing
        grdResultsView.Columns.Clear()

        If loAnalysis.Analyzed Then
            chartResults.UpdateDefaultAxisRanges(True)

            grdResults.DataSource = CreateSimulationResultsTable(loAnalysis, vbNewLine)
            grdResultsView.PopulateColumns()
            ' The first two columns are pinned to the left, so they stay in view when the grid
            ' scrolls sideways.
            grdResultsView.Columns(0).Fixed = DevExpress.XtraGrid.Columns.FixedStyle.Left
            grdResultsView.Columns(1).Fixed = DevExpress.XtraGrid.Columns.FixedStyle.Left
        End If

        ' This walks whatever columns exist, so it does nothing when the grid was left empty.
        For Each loColumn As DevExpress.XtraGrid.Columns.GridColumn In grdResultsView.Columns
            loColumn.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Far
        Next

        grdResultsView.EndDataUpdate()

        grdResultsView.BestFitColumns()
    End Sub

    Public Overrides Sub UpdateLanguage()
        chartResults.UpdateStrings()
    End Sub
#End Region

End Class
