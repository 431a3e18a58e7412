' Builds the APS slope chart against project location, with one line per selected profile, using
' the same reset, fill and resume sequence as the elevation chart. Series are filled from a slope
' table only when the analysis has been analyzed. Unlike the elevation chart, the Y unit label
' does not come from a project unit setting. It is chosen between two fixed units by the metric
' flag. Point symbols are left as the applied style sets them.
Option Strict On
Option Explicit On
Option Infer Off

Imports C1.Win.C1Chart
Imports LORDATIX.UI.Win
Imports ZaldaTix.Common
Imports Anlz = ZaldaTix.Common.Analyses
Imports L = ZaldaTix.Win.Analyses.My.Resources.Strings
Imports LORDATIX

Namespace APS
    ''' <summary>
    ''' Helper class to draw APS charts
    ''' </summary>
    Partial Public NotInheritable Class Charts
        ''' <summary>Draws the standard report slope chart</summary>
        ''' <param name="aoChart">Chart to be drawn</param>
        ''' <param name="abPrinting">Prepare the graph for printing.</param>
        Public Shared Sub DrawSlopeChart(ByVal aoChart As ChartEx, ByVal abPrinting As Boolean)
            Dim loTemplate As ChartTemplate = Utils.GetChartTemplate(abPrinting)

            Dim loAnalysis As Anlz.APS.Analysis = CType(Application.Project.Analyses(AnalysisType.eAnalysisType.aps), Anlz.APS.Analysis)
            aoChart.SuspendPainting()
            aoChart.Initialize(True, loTemplate)
            aoChart.Legend.Visible = True

            If loAnalysis.Analyzed Then

                Dim loTable As ChartTable = Anlz.APS.Tables.CreateSlopeTable(loAnalysis)

                aoChart.ChartArea.AxisX.Text = Application.Project.LocationText
                ' Only the axis label depends on this flag: metric projects show eUnit.m_m, all
                ' others eUnit.in_ft.
                If Application.Project.UsingMetric.GetValue() Then
                    aoChart.ChartArea.AxisY.Text = L.Slope & UnitConversion.Unit(eUnit.m_m).ToString(eUnitFormat.Abbreviated)
                Else
                    aoChart.ChartArea.AxisY.Text = L.Slope & UnitConversion.Unit(eUnit.in_ft).ToString(eUnitFormat.Abbreviated)
                End If
                ' add profiles
                Dim index As Integer = 0

                ' add selected profiles
                For Each loProfile As SelectedProfile In loAnalysis.ActualSelections
                    Dim series As ChartDataSeries = aoChart.AddSeriesWithStyle()
                    series.Display = SeriesDisplayEnum.ExcludeHoles
                    series.Label = loProfile.Expand(loAnalysis.FilesReadOnly).Title
                    ' Column pairs are taken by position: the selection at index 1 reads X from
                    ' column 2 and Y from column 3, so the table's column order must follow
                    ' ActualSelections.
                    series.X.CopyDataIn(loTable.Values(2 * index))
                    series.Y.CopyDataIn(loTable.Values(2 * index + 1))
                    index += 1
                Next

                ' Markers are added after the slope series, using SelectedProfiles.
                Utils.ShowEventMarkers(loAnalysis.SelectedProfiles, aoChart)

                aoChart.ArrangeElements()
                aoChart.FormatAxisAnnotation(AxisIdEnum.X)
                aoChart.FormatAxisAnnotation(AxisIdEnum.Y)
            End If
            aoChart.ResumePainting()

        End Sub

    End Class
End Namespace
