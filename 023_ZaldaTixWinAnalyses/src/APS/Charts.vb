' Declares the APS chart helper, which cannot be inherited or instantiated, and draws the
' correlation chart: offset against correlation value for each selected profile that is not the
' reference. The other APS chart methods are partial parts of this class and follow the same
' sequence: pick a template, suspend painting, initialize, fill only if analyzed, then resume.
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
    Public NotInheritable Class Charts
        ''' <summary>
        ''' A private constructor stops instances being created; every shown member is Shared.
        ''' </summary>
        Private Sub New()
            '.Constructor
        End Sub

        ''' <summary>Draws the standard report correlation chart</summary>
        ''' <param name="aoChart">Chart to be drawn</param>
        ''' <param name="abPrinting">Prepare the graph for printing.</param>
        Public Shared Sub DrawCorrelationChart(ByVal aoChart As ChartEx, ByVal abPrinting As Boolean)
            Dim loTemplate As ChartTemplate = Utils.GetChartTemplate(abPrinting)

            Dim loAnalysis As Anlz.APS.Analysis = CType(Application.Project.Analyses(AnalysisType.eAnalysisType.aps), Anlz.APS.Analysis)
            aoChart.SuspendPainting()
            aoChart.Initialize(True, loTemplate)
            aoChart.Legend.Visible = True

            If loAnalysis.Analyzed Then

                ' set labels
                aoChart.ChartArea.AxisX.Text = L.Offset & loAnalysis.Results.First.Value.CorrelationOffsets.Unit.ToString(eUnitFormat.Abbreviated)
                aoChart.ChartArea.AxisY.Text = L.Correlation & loAnalysis.Results.First.Value.CorrelationValues.Unit.ToString(eUnitFormat.Abbreviated)

                ' add profiles
                Dim index As Integer = 0
                Dim loTable As ChartTable = Anlz.APS.Tables.CreateCorrelationTable(loAnalysis)

                ' add selected profiles
                For Each loProfile As SelectedProfile In loAnalysis.ActualSelections.Where(Function(aoSelection) Not aoSelection.IsReference.GetValue())
                    Dim series As ChartDataSeries = aoChart.AddSeriesWithStyle()
                    series.Display = SeriesDisplayEnum.ExcludeHoles
                    series.Label = loProfile.Expand(loAnalysis.FilesReadOnly).Title
                    series.X.CopyDataIn(loTable.Values(2 * index))
                    series.Y.CopyDataIn(loTable.Values(2 * index + 1))
                    index += 1
                Next

                ' Layout and axis formatting run only after all series are added, so they see the
                ' final data ranges.
                aoChart.ArrangeElements()
                aoChart.FormatAxisAnnotation(AxisIdEnum.X)
                aoChart.FormatAxisAnnotation(AxisIdEnum.Y)
            End If
            aoChart.ResumePainting()
        End Sub

    End Class
End Namespace
