' Shows the workspace project's APS analysis as a summary grid and a chart. UpdateData caches the
' analysis, binds its summary table to the grid, redraws the chart and refocuses the selected
' result row. ClearData empties the chart and drops the cached table and analysis. The chart
' methods read the analysis cached by UpdateData.
Imports ZaldaTix.Common


Friend NotInheritable Class ucAPSResults

    ''' <summary>
    ''' Set by UpdateData and read by both chart routines; ClearData resets it to Nothing.
    ''' </summary>
    Private moAnalysis As Common.Analyses.APS.Analysis
    Private moTable As DataTable

    Public Sub New()

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.

    End Sub
    ''' <summary>
    ''' The printed copy follows the analysis's SelectedChart setting and passes True, while the
    ''' on-screen chart follows SelectedView and passes False. Any other value leaves the print
    ''' chart as it was passed in.
    ''' </summary>
    Private Sub chartResults_DrawChartForPrinting(ByVal aoChart As LORDATIX.UI.Win.ChartEx) Handles chartResults.DrawChartForPrinting

        Select Case moAnalysis.SelectedChart.GetValue()
            Case Common.Analyses.APS.ChartType.eChartType.Correlation
                Reports.Analyses.APS.Charts.DrawCorrelationChart(aoChart, True)
            Case Common.Analyses.APS.ChartType.eChartType.Filtered
                Reports.Analyses.APS.Charts.DrawSlopeChart(aoChart, True)
            Case Common.Analyses.APS.ChartType.eChartType.Shifted
                Reports.Analyses.APS.Charts.DrawElevationChart(aoChart, True)
            Case Else
                'just return with no chart
        End Select

    End Sub

    Public Sub ClearData()
        Me.chartResults.Clear()

        moTable = Nothing
        moAnalysis = Nothing
    End Sub

    Public Sub UpdateData()
        moAnalysis = DirectCast(Workspace.Project.Analyses(eAnalysisType.APS), Common.Analyses.APS.Analysis)

        ' If the analysis has not been run, the grid and chart keep whatever they last showed.
        If moAnalysis.Analyzed Then

            moTable = Reports.Analyses.APS.Tables.CreateSummaryTable(moAnalysis, vbNewLine)
            ' Rebinding and column setup sit between BeginDataUpdate and EndDataUpdate, so the
            ' view refreshes once rather than after each change.
            Me.gvResults.BeginDataUpdate()
            Me.grdResults.DataSource = moTable
            Me.gvResults.PopulateColumns()
            ' Column 0 holds the result key that the loop below matches, so it stays hidden.
            gvResults.Columns(0).Visible = False
            grdResults.UpdateColumnFormats()

            'right-align the cell text for every column
            For Each oColumn As DevExpress.XtraGrid.Columns.GridColumn In gvResults.Columns
                oColumn.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Far
            Next

            gvResults.EndDataUpdate()
            gvResults.BestFitColumns()

            UpdateChart()

            ' Focuses the first row whose column 0 text equals SelectedResultKey, then exits. If
            ' no row matches, the grid keeps its default focus.
            For iRow As Integer = 0 To moTable.Rows.Count - 1
                If (CStr(Me.moTable.Rows(iRow).Item(0)) = moAnalysis.SelectedResultKey.GetValue()) Then
                    gvResults.FocusedRowHandle = iRow
                    Exit Sub
                End If
            Next iRow
        End If

    End Sub
    Private Sub UpdateChart()

        Select Case moAnalysis.SelectedView.GetValue()
            Case Common.Analyses.APS.ViewType.eViewType.Correlation
                Reports.Analyses.APS.Charts.DrawCorrelationChart(chartResults.Chart, False)
            Case Common.Analyses.APS.ViewType.eViewType.Elevation
                Reports.Analyses.APS.Charts.DrawElevationChart(chartResults.Chart, False)
            Case Common.Analyses.APS.ViewType.eViewType.Slope
                Reports.Analyses.APS.Charts.DrawSlopeChart(chartResults.Chart, False)
        End Select
        ' Resets the default axis ranges after every redraw, even when the view matched no case.
        chartResults.UpdateDefaultAxisRanges(True)
    End Sub


    ''' <summary>
    ''' Refreshes the chart's text after a language change.
    ''' </summary>
    Public Sub UpdateLanguage()
        Me.chartResults.UpdateStrings()

    End Sub
End Class
