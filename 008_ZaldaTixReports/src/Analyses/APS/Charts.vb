' Draws the APS correlation, elevation and slope charts on a ChartEx, always reading the APS
' analysis from the workspace's current project. Each method suspends painting and reinitializes
' the chart with the print or screen template. When the analysis is analyzed, it adds one series
' per selection, taking X and Y from consecutive column pairs of the matching ChartTable. The
' correlation chart skips reference profiles, while the elevation and slope charts draw every
' actual selection and add event markers. Painting resumes whether or not series were added.
Imports System
Imports LORDATIX.UI.Win
Imports ZaldaTix.Common
Imports ZaldaTix.Common.Analyses
Imports ZaldaTix.Common.Analyses.APS
Imports ZaldaTix.Languages
Imports LORDATIX.Units

Namespace Analyses.APS
  Public NotInheritable Class Charts

    ''' <summary>
    ''' The private constructor prevents instances; every member is Shared.
    ''' </summary>
    Private Sub New()
    End Sub

    ' Draws correlation chart for the APS analysis on the passed in C1Chart.
    Public Shared Sub DrawCorrelationChart(ByVal aoChart As ChartEx, ByVal abPrinting As Boolean)
      Dim loChartStyle As ChartTemplate = Utils.GetChartTemplate(abPrinting)
      Dim loAnalysis As ZaldaTix.Common.Analyses.APS.Analysis = DirectCast(Workspace.Project.Analyses(eAnalysisType.APS), ZaldaTix.Common.Analyses.APS.Analysis)

      aoChart.SuspendPainting()
      ' Initialization happens before the Analyzed test, so an unanalyzed analysis leaves a
      ' cleared chart with a visible legend and no series.
      aoChart.Initialize(True, loChartStyle)
      aoChart.Legend.Visible = True

      If loAnalysis.Analyzed Then
        ' Both axis units are read from the first entry in Results only.
        aoChart.ChartArea.AxisX.Text = Strings.Offset & loAnalysis.Results.First.Value.CorrelationOffsets.Unit.ToString(LORDATIX.Units.UnitFormat.ShortNameSpaceAndParantheses)
        aoChart.ChartArea.AxisY.Text = Strings.Correlation & loAnalysis.Results.First.Value.CorrelationValues.Unit.ToString(LORDATIX.Units.UnitFormat.ShortNameSpaceAndParantheses)
        Dim loTable As ChartTable = Tables.CreateCorrelationTable(loAnalysis)
        Dim liInd As Integer = 0
        ' The counter advances only for selections that get a series, so the pairing relies on the
        ' table holding one column pair per non-reference selection, in this same order.
        For Each loSelection As SelectedProfile In loAnalysis.ActualSelections.Where(Function(aoSelection) Not aoSelection.IsReference.GetValue)
          Dim loSeries As C1.Win.C1Chart.ChartDataSeries = aoChart.AddSeriesWithStyle()
          loSeries.Label = loSelection.Expand(loAnalysis.FilesReadOnly).Title
          ' Series i reads columns 2i for X and 2i+1 for Y; for example, the second series reads
          ' columns 2 and 3.
          loSeries.X.CopyDataIn(loTable.Values(2 * liInd))
          loSeries.Y.CopyDataIn(loTable.Values(2 * liInd + 1))
          liInd += 1
        Next

        aoChart.ArrangeElements()
        aoChart.FormatAxisAnnotation(C1.Win.C1Chart.AxisIdEnum.X)
        aoChart.FormatAxisAnnotation(C1.Win.C1Chart.AxisIdEnum.Y)
      End If
      aoChart.ResumePainting()
    End Sub

    ' Draws elevation chart for the APS analysis on the passed in C1Chart.
    Public Shared Sub DrawElevationChart(ByVal aoChart As ChartEx, ByVal abPrinting As Boolean)
      Dim loChartStyle As ChartTemplate = Utils.GetChartTemplate(abPrinting)
      Dim loAnalysis As ZaldaTix.Common.Analyses.APS.Analysis = DirectCast(Workspace.Project.Analyses(eAnalysisType.APS), ZaldaTix.Common.Analyses.APS.Analysis)
      ' The counter is never assigned, but a VB Integer local starts at 0, so the first series
      ' reads columns 0 and 1.
      Dim liInd As Integer

      aoChart.SuspendPainting()
      aoChart.Initialize(True, loChartStyle)
      aoChart.Legend.Visible = True

      If loAnalysis.Analyzed Then
        aoChart.ChartArea.AxisX.Text = Strings.Distance & UnitConversion.Units(Workspace.Project.DistanceUnit).ToString(LORDATIX.Units.UnitFormat.ShortNameSpaceAndParantheses)
        aoChart.ChartArea.AxisY.Text = Strings.Elevation & UnitConversion.Units(Workspace.Project.ElevationUnit).ToString(LORDATIX.Units.UnitFormat.ShortNameSpaceAndParantheses)
        Dim loTable As ChartTable = Tables.CreateElevationTable(loAnalysis)

        ' Unlike the correlation chart, reference profiles are included here, so the table needs a
        ' column pair for every actual selection.
        For Each loSelection As SelectedProfile In loAnalysis.ActualSelections
          Dim loSeries As C1.Win.C1Chart.ChartDataSeries = aoChart.AddSeriesWithStyle()
          loSeries.Label = loSelection.Expand(loAnalysis.FilesReadOnly).Title
          ' Markers are turned off, so elevation series draw as lines only.
          loSeries.SymbolStyle.Shape = C1.Win.C1Chart.SymbolShapeEnum.None
          loSeries.X.CopyDataIn(loTable.Values(2 * liInd))
          loSeries.Y.CopyDataIn(loTable.Values(2 * liInd + 1))
          liInd += 1
        Next
        ' Event markers are taken from SelectedProfiles, not from the ActualSelections used for
        ' the series.
        Utils.ShowEventMarkers(loAnalysis.SelectedProfiles, aoChart)
        aoChart.ArrangeElements()
        aoChart.FormatAxisAnnotation(C1.Win.C1Chart.AxisIdEnum.X)
        aoChart.FormatAxisAnnotation(C1.Win.C1Chart.AxisIdEnum.Y)
      End If
      aoChart.ResumePainting()
    End Sub

    ' Draws slope chart for the APS analysis on the passed in C1Chart.
    Public Shared Sub DrawSlopeChart(ByVal aoChart As ChartEx, ByVal abPrinting As Boolean)
      Dim loChartStyle As ChartTemplate = Utils.GetChartTemplate(abPrinting)
      Dim loAnalysis As ZaldaTix.Common.Analyses.APS.Analysis = DirectCast(Workspace.Project.Analyses(eAnalysisType.APS), ZaldaTix.Common.Analyses.APS.Analysis)
      Dim liInd As Integer

      aoChart.SuspendPainting()
      aoChart.Initialize(True, loChartStyle)
      aoChart.Legend.Visible = True

      If loAnalysis.Analyzed Then
        Dim loTable As ChartTable = Tables.CreateSlopeTable(loAnalysis)

        ' The X axis label is the project's location text, with no unit appended.
        aoChart.ChartArea.AxisX.Text = Workspace.Project.LocationText
        ' Slope units depend on elevation units
        If Workspace.Project.UsingMetric.GetValue Then
          ' Only the label changes: percent for metric projects, inches per foot otherwise. The
          ' table values are used as Tables returns them.
          aoChart.ChartArea.AxisY.Text = Strings.Slope & UnitConversion.Units(eUnit.Percent).ToString(LORDATIX.Units.UnitFormat.ShortNameSpaceAndParantheses)
        Else
          aoChart.ChartArea.AxisY.Text = Strings.Slope & UnitConversion.Units(eUnit.InchesPerFeet).ToString(LORDATIX.Units.UnitFormat.ShortNameSpaceAndParantheses)
        End If

        For Each loSelection As SelectedProfile In loAnalysis.ActualSelections
          Dim loSeries As C1.Win.C1Chart.ChartDataSeries = aoChart.AddSeriesWithStyle()
          loSeries.Label = loSelection.Expand(loAnalysis.FilesReadOnly).Title
          loSeries.X.CopyDataIn(loTable.Values(2 * liInd))
          loSeries.Y.CopyDataIn(loTable.Values(2 * liInd + 1))
          liInd += 1
        Next
        ' As in the elevation chart, markers are added after all series, before elements are
        ' arranged and axes are formatted.
        Utils.ShowEventMarkers(loAnalysis.SelectedProfiles, aoChart)
        aoChart.ArrangeElements()
        aoChart.FormatAxisAnnotation(C1.Win.C1Chart.AxisIdEnum.X)
        aoChart.FormatAxisAnnotation(C1.Win.C1Chart.AxisIdEnum.Y)
      End If
      aoChart.ResumePainting()
    End Sub

  End Class
End Namespace
