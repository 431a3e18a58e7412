' Shows the APS analysis results as a grid and a chart. UpdateData fetches the project's APS
' analysis and, only if it has been analyzed, builds a summary table, binds it to the grid, draws
' the chart for the selected view and focuses the selected result's row. ClearData empties both
' controls and drops the stored analysis and table.
Imports ZaldaTix.Common
Imports ZaldaTix.Common.Analyses.APS
Imports DevExpress.XtraGrid.Views.Grid

Namespace ZaldaTix.WinForms
Friend NotInheritable Class ucAPSResults

    Private m_Analysis As Analysis
    Private m_Data As DataTable

    Public Sub ClearData()

        'Clear control(s)
        chartResults.Clear()
        grdResults.DataSource = Nothing

        m_Data = Nothing
        m_Analysis = Nothing

    End Sub

    Public Sub UpdateData()

        'Set pointer(s)
        m_Analysis = Common.Application.Project.Analyses(AnalysisType.eAnalysisType.APS)

        'Update control(s)
        If m_Analysis.Analyzed Then
            m_Data = Tables.CreateSummaryTable(m_Analysis, LORDATIX.ControlChars.CrLf)

            ' Column regeneration, formatting and alignment are batched between BeginDataUpdate
            ' and EndDataUpdate so the grid refreshes once.
            gvResults.BeginDataUpdate()
            grdResults.DataSource = m_Data
            gvResults.PopulateColumns()
            'set visibility
            gvResults.Columns(3).Visible = False
            grdResults.UpdateColumnFormats()
            For Each col As DevExpress.XtraGrid.Columns.GridColumn In gvResults.Columns
                col.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Far
            Next
            gvResults.EndDataUpdate()

            ' Best fit runs after EndDataUpdate so widths are measured on the final columns.
            gvResults.BestFitColumns()

            'Update chart
            UpdateChart()

            'Select Row
            If m_Analysis.Analyzed Then
                For Index As Integer = 0 To m_Data.Rows.Count - 1
                    ' The first row whose column 3 text equals the selected key gets focus; if
                    ' none matches, focus is not changed here.
                    If CStr(m_Data.Rows(Index).Item(3)) = m_Analysis.SelectedResultKey.GetValue Then
                        gvResults.FocusedRowHandle = Index
                        Return
                    End If
                Next
            End If
        End If

    End Sub

    Private Sub UpdateChart()

        ' A view other than the three listed leaves the chart undrawn, but its axis ranges are
        ' still updated.
        Select Case m_Analysis.SelectedView.GetValue

            Case ViewType.eViewType.Correlation
                Win.Analyses.APS.Charts.DrawCorrelationChart(chartResults.MainChart, False)
            Case ViewType.eViewType.Elevation
                Win.Analyses.APS.Charts.DrawElevationChart(chartResults.MainChart, False)
            Case ViewType.eViewType.Slope
                Win.Analyses.APS.Charts.DrawSlopeChart(chartResults.MainChart, False)

        End Select

        chartResults.UpdateDefaultAxisRanges(True)

    End Sub

    Private Sub chartResults_DrawChartForPrinting(ByVal chart As LORDATIX.UI.Win.ChartEx) Handles chartResults.DrawChartForPrinting
        ' Chooses by SelectedChart, not SelectedView: Filtered draws the slope chart and Shifted
        ' draws the elevation chart, passing True where the on-screen path passes False.
        Select Case m_Analysis.SelectedChart.GetValue
            Case ChartType.eChartType.Correlation
                Win.Analyses.APS.Charts.DrawCorrelationChart(chart, True)
            Case ChartType.eChartType.Filtered
                Win.Analyses.APS.Charts.DrawSlopeChart(chart, True)
            Case ChartType.eChartType.Shifted
                Win.Analyses.APS.Charts.DrawElevationChart(chart, True)
        End Select
    End Sub

    Public Sub UpdateLanguage()

        'Set custom strings
        chartResults.UpdateStrings()

    End Sub

End Class
End Namespace
