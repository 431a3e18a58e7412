' Builds the APS elevation chart, plotting elevation against distance with one line per selected
' profile, from a table produced by the analysis layer. The method picks a screen or print
' template and resets the chart. Axes and series are filled only when the APS analysis reports it
' has been analyzed; otherwise the chart stays initialized but empty. Painting is suspended for
' the whole rebuild and resumed at the end.
Option Strict On
Option Explicit On
Option Infer Off

Imports C1.Win.C1Chart
Imports LORDATIX
Imports LORDATIX.UI.Win
Imports ZaldaTix.Common
Imports Anlz = ZaldaTix.Common.Analyses
Imports L = ZaldaTix.Win.Analyses.My.Resources.Strings

Namespace APS
    ''' <summary>
    ''' Helper class to draw APS charts
    ''' </summary>
    Partial Public NotInheritable Class Charts
        ''' <summary>Draws the standard report elevation chart</summary>
        ''' <param name="aoChart">Chart to be drawn</param>
        ''' <param name="abPrinting">Prepare the graph for printing.</param>
        Public Shared Sub DrawElevationChart(ByVal aoChart As ChartEx, ByVal abPrinting As Boolean)
            Dim loTemplate As ChartTemplate = Utils.GetChartTemplate(abPrinting)

            Dim loAnalysis As Anlz.APS.Analysis = CType(Application.Project.Analyses(AnalysisType.eAnalysisType.aps), Anlz.APS.Analysis)
            aoChart.SuspendPainting()
            aoChart.Initialize(True, loTemplate)
            aoChart.Legend.Visible = True

            If loAnalysis.Analyzed Then
                With aoChart.ChartArea
                    .AxisX.Text = L.Distance & UnitConversion.Unit(Application.Project.DistanceUnit).ToString(eUnitFormat.Abbreviated)
                    .AxisY.Text = L.Elevation & UnitConversion.Unit(Application.Project.ElevationUnit).ToString(eUnitFormat.Abbreviated)
                End With

                ' add profiles
                Dim index As Integer = 0
                ' The table is read as interleaved columns, X at 2*index and Y at 2*index+1, in
                ' the same order as ActualSelections; the third selection (index 2) reads columns
                ' 4 and 5.
                Dim loTable As ChartTable = Anlz.APS.Tables.CreateElevationTable(loAnalysis)

                ' add selected profiles
                For Each loProfile As SelectedProfile In loAnalysis.ActualSelections
                    Dim series As ChartDataSeries = aoChart.AddSeriesWithStyle()
                    series.Display = SeriesDisplayEnum.ExcludeHoles
                    series.Label = loProfile.Expand(loAnalysis.FilesReadOnly).Title
                    ' Symbols are switched off, so each profile draws as a plain line.
                    series.SymbolStyle.Shape = SymbolShapeEnum.None
                    series.X.CopyDataIn(loTable.Values(2 * index))
                    series.Y.CopyDataIn(loTable.Values(2 * index + 1))
                    index += 1
                Next


                ' Event markers are taken from SelectedProfiles, not ActualSelections, and are
                ' added after all profile series exist.
                Utils.ShowEventMarkers(loAnalysis.SelectedProfiles, aoChart)

                aoChart.ArrangeElements()
                aoChart.FormatAxisAnnotation(AxisIdEnum.X)
                aoChart.FormatAxisAnnotation(AxisIdEnum.Y)
            End If
            aoChart.ResumePainting()
        End Sub

    End Class
End Namespace
