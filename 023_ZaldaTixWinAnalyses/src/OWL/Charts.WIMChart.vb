' Draws the OWL WIM index chart against location for the first selected profile. It adds a
' before-grinding curve when the analysis is analyzed and an after-grinding curve when it is
' ground. Two horizontal red lines mark the lower and upper site thresholds for the project's site
' type. The lower threshold's unit sets both the Y-axis unit label and the unit in which both
' curves' values are fetched. Axis labels, chart type, axis minimum handling and threshold lines
' are applied whatever the analysis state, while each curve depends on its own flag.
Option Strict On
Option Explicit On
Option Infer Off

Imports C1.Win.C1Chart
Imports LORDATIX
Imports LORDATIX.UI.Win
Imports ZaldaTix.Common
Imports Anlz = ZaldaTix.Common.Analyses.OWL
Imports L = ZaldaTix.Win.Analyses.My.Resources.Strings

Namespace OWL
    ''' <summary>
    ''' Helper class to draw WIM charts
    ''' </summary>
    Partial Public NotInheritable Class Charts
        ''' <summary>Draws the WIM index chart</summary>
        ''' <param name="aoChart">Chart to be drawn</param>
        ''' <param name="abPrinting">Prepare the graph for printing.</param>
        Public Shared Sub DrawWIMChart(ByVal aoChart As ChartEx, ByVal abPrinting As Boolean)

            Dim loUnit As eUnit = eUnit.UnDefined
            Dim lfValues As Single()
            Dim loSeries As ChartDataSeries

            Dim loTemplate As ChartTemplate = Utils.GetChartTemplate(abPrinting)

            Dim loAnalysis As Anlz.Analysis = CType(Application.Project.Analyses(AnalysisType.eAnalysisType.owl), Anlz.Analysis)
            ' Only the first selected profile supplies titles and the file used to map indices to
            ' locations, so at least one selection must exist.
            Dim loExProfile As ExpandedSelection = loAnalysis.SelectedProfiles(0).Expand(loAnalysis.FilesReadOnly)

            aoChart.SuspendPainting()
            aoChart.Initialize(True, loTemplate)
            aoChart.Legend.Visible = True

            ' set labels
            aoChart.ChartArea.AxisX.Text = Application.Project.LocationText
            aoChart.ChartArea.AxisY.Text = L.WIMIndex

            ' An XY plot lets each series carry its own X values, which SetDataSeriesLocation
            ' fills below.
            aoChart.ChartGroups.Group0.ChartType = Chart2DTypeEnum.XYPlot
            aoChart.ChartGroups.Group0.ShowOutline = False
            ' The curves are fetched in this unit, so the axis label and the plotted values agree.
            loUnit = Anlz.Analysis.SiteThresholds.Lower(loAnalysis.SiteType.GetValue()).Unit.ID

            If loAnalysis.Analyzed Then
                With loAnalysis.BeforeGrindingResults
                    aoChart.ChartArea.AxisY.Text &= UnitConversion.Unit(loUnit).ToString(eUnitFormat.Abbreviated)
                    loSeries = aoChart.AddSeriesWithStyle("Noground")
                    loSeries.Display = SeriesDisplayEnum.ExcludeHoles
                    loSeries.Label = loExProfile.Title & " - " & L.NoGrinding & ")"

                    ' The plot filter with the NaN method is set only on the before-grinding
                    ' series; the after-grinding series keeps its style's settings.
                    loSeries.PlotFilter = 1
                    loSeries.PlotFilterMethod = PlotFilterMethodEnum.NaN

                    loSeries.SymbolStyle.Shape = SymbolShapeEnum.None
                    ' X values come from the results' uncropped start and stop indices, while Y
                    ' comes from the cropped WIM index array, so both must describe the same
                    ' number of points.
                    Utils.SetDataSeriesLocation(loExProfile.File, .UncroppedStartIndex.GetValue(), .UncroppedStopIndex.GetValue(), loSeries)

                    ' transfer whole array to chart
                    lfValues = .WIMIndexCropped.GetValues(loUnit)
                    loSeries.Y.CopyDataIn(lfValues)
                End With
            End If
            ' This check is independent of Analyzed, so the after-grinding curve is added whenever
            ' Ground is set.
            If loAnalysis.Ground Then
                loSeries = aoChart.AddSeriesWithStyle("ground")
                loSeries.Display = SeriesDisplayEnum.ExcludeHoles
                loSeries.Label = loExProfile.Title & " - " & L.AfterGrinding & ")"
                loSeries.SymbolStyle.Shape = SymbolShapeEnum.None


                With loAnalysis.AfterGrindingResults
                    Utils.SetDataSeriesLocation(loExProfile.File, .UncroppedStartIndex.GetValue, .UncroppedStopIndex.GetValue(), loSeries)
                    lfValues = .WIMIndexCropped.GetValues(loUnit)
                    loSeries.Y.CopyDataIn(lfValues)
                End With
            End If

            ' If every plotted value is at or above the lower threshold, the axis is pinned to
            ' start at 0. With a threshold of 2 and lowest data of 3, the axis then runs from 0,
            ' so the threshold line at 2 falls inside the visible range.
            If aoChart.ChartGroups.Group0.ChartData.MinY >= Anlz.Analysis.SiteThresholds.Lower(loAnalysis.SiteType.GetValue()).GetValue() Then
                aoChart.ChartArea.AxisY.Min = 0.0
            End If

            ' Markers are placed before the threshold lines are added, so they see only the curve
            ' series.
            Utils.ShowEventMarkers(loAnalysis.SelectedProfiles, aoChart)

            ' plot threshold line 1
            loSeries = aoChart.ChartGroups.Group0.ChartData.SeriesList.AddNewSeries()
            loSeries.Display = SeriesDisplayEnum.ExcludeHoles
            loSeries.LegendEntry = False
            loSeries.LineStyle.Color = Color.Red
            loSeries.LineStyle.Pattern = LinePatternEnum.Solid
            loSeries.LineStyle.Thickness = 2
            loSeries.SymbolStyle.Shape = SymbolShapeEnum.None
            loSeries.PointData.Length = 2
            loSeries.X(0) = aoChart.ChartGroups.Group0.ChartData.MinX
            loSeries.Y(0) = Anlz.Analysis.SiteThresholds.Lower(loAnalysis.SiteType.GetValue()).GetValue()
            loSeries.X(1) = aoChart.ChartGroups.Group0.ChartData.MaxX
            loSeries.Y(1) = Anlz.Analysis.SiteThresholds.Lower(loAnalysis.SiteType.GetValue()).GetValue()

            ' plot threshold line 2
            loSeries = aoChart.ChartGroups.Group0.ChartData.SeriesList.AddNewSeries()
            loSeries.Display = SeriesDisplayEnum.ExcludeHoles
            loSeries.LegendEntry = False
            loSeries.LineStyle.Color = Color.Red
            loSeries.LineStyle.Pattern = LinePatternEnum.Solid
            loSeries.LineStyle.Thickness = 2
            loSeries.SymbolStyle.Shape = SymbolShapeEnum.None
            loSeries.PointData.Length = 2
            loSeries.X(0) = aoChart.ChartGroups.Group0.ChartData.MinX
            loSeries.Y(0) = Anlz.Analysis.SiteThresholds.Upper(loAnalysis.SiteType.GetValue()).GetValue()
            loSeries.X(1) = aoChart.ChartGroups.Group0.ChartData.MaxX
            loSeries.Y(1) = Anlz.Analysis.SiteThresholds.Upper(loAnalysis.SiteType.GetValue()).GetValue()

            aoChart.ArrangeElements()
            aoChart.FormatAxisAnnotation(AxisIdEnum.X)
            aoChart.FormatAxisAnnotation(AxisIdEnum.Y)

            aoChart.ResumePainting()
        End Sub

    End Class
End Namespace
