' Builds the charts for OWL analysis reports. These are an elevation comparison of the profiles
' before and after grinding, a WIM index chart with two red site-threshold lines, and shaded
' rectangles for enabled grinding locations. The two top-level drawing routines suspend painting,
' initialize the chart from a print or screen template, and add series. Each series takes its X
' values from the data file's locations over a result's uncropped index range. The routines then
' format both axes and resume painting. DrawProfile and CreateWimThresholdSeries are the building
' blocks they call, and only the first selected profile supplies titles and the data file.
Imports C1.Win.C1Chart
Imports ZaldaTix.Common.Analyses.Grinding
Imports ZaldaTix.Common.Analyses.OWL
Imports LORDATIX.Profiles
Imports LORDATIX.UI.Win

Namespace Analyses.OWL
Public NotInheritable Class Charts

    ''' <summary>
    ''' The private constructor keeps the class a holder of shared methods only.
    ''' </summary>
    Private Sub New()
    End Sub

    ''' <summary>
    ''' Draws the comparison chart for OWL reports.
    ''' </summary>
    ''' <param name="aoChart">The chart to draw to.</param>
    ''' <param name="aAnalysis">The analysis.</param>
    ''' <param name="abShowGroundData">Whether to show the ground data (if applicable).</param>
    ''' <param name="abPrinting">True to indicate that the chart will be printed; False otherwise.</param>
    Public Shared Sub DrawComparison(ByVal aoChart As ChartEx, ByVal aAnalysis As ZaldaTix.Common.Analyses.OWL.Analysis, ByVal abShowGroundData As Boolean, ByVal abPrinting As Boolean)
        ' Setup chart properties.
        Dim lsLabel As String
        ' The template differs for printed and on-screen output, so abPrinting decides the chart's
        ' look.
        Dim loTemplate As ChartTemplate = Utils.GetChartTemplate(abPrinting)


        ' Painting stays suspended while the chart is rebuilt, so ResumePainting at the end must
        ' still be reached for the chart to show again.
        aoChart.SuspendPainting()
        aoChart.Initialize(True, loTemplate)
        aoChart.Legend.Visible = True
        aoChart.ChartArea.AxisX.Text = ZaldaTix.Common.Workspace.Project.LocationText
        aoChart.ChartArea.AxisY.Text = ZaldaTix.Languages.Strings.Elevation & LORDATIX.Units.UnitConversion.Units(ZaldaTix.Common.Workspace.Project.ElevationUnit).ToString(LORDATIX.Units.UnitFormat.ShortNameSpaceAndParantheses)

        ' SelectedProfiles must hold at least one entry. Its first profile gives both series their
        ' title prefix and their data file.
        Dim loSelection As ZaldaTix.Common.ExpandedSelection = aAnalysis.SelectedProfiles(0).Expand(aAnalysis.FilesReadOnly)

        ' Draw profiles.
        If aAnalysis.Analyzed Then
            lsLabel = loSelection.Title & ": " & ZaldaTix.Languages.Strings.NoGrinding
            ' The before-grinding profile is drawn only once the analysis has run.
            DrawProfile(aoChart, aAnalysis.BeforeGrindingResults.ComparisonProfile, loSelection.File, lsLabel)
        End If

        ' The after-grinding profile needs both the caller's flag and a ground analysis. Analyzed
        ' is not checked here.
        If abShowGroundData AndAlso aAnalysis.Ground Then
            lsLabel = loSelection.Title & ": " & ZaldaTix.Languages.Strings.AfterGrinding
            DrawProfile(aoChart, aAnalysis.AfterGrindingResults.ComparisonProfile, loSelection.File, lsLabel)
        End If

        ' Event markers depend on the project setting here, whereas DrawWIMChart shows them
        ' whenever the analysis has run.
        If ZaldaTix.Common.Workspace.Project.ShowEvents.GetValue Then
            Utils.ShowEventMarkers(aAnalysis.SelectedProfiles, aoChart)
        End If

        ' Finish up.
        aoChart.UpdateImage()
        aoChart.FormatAxisAnnotation(AxisIdEnum.X)
        aoChart.FormatAxisAnnotation(AxisIdEnum.Y)
        aoChart.ResumePainting()
    End Sub

    ''' <summary>
    ''' Replaces every alarm zone on the chart with one rectangle per enabled grinding location that
    ''' overlaps the section. Each rectangle spans aMinY to aMaxY vertically and runs horizontally
    ''' between the locations of the overlap's first and last index.
    ''' </summary>
    Public Shared Sub DrawGrindingLocations(ByVal aChart As ChartEx, ByVal aFile As DataFile, ByVal aSection As Section, ByVal aGrindingLocations As IEnumerable(Of GrindingLocation), ByVal aMinY As Double, ByVal aMaxY As Double)
        Dim loAlarmZones As AlarmZonesCollection = aChart.ChartArea.PlotArea.AlarmZones

        ' The pair returned by Intersect is used directly as indexes into this array, so both
        ' values must fall within its bounds.
        Dim lafLocations() As Double = Utils.GetLocations(aFile, aSection.StartIndex, aSection.StopIndex)

        aChart.BeginUpdate()
        ' Clearing first keeps repeated calls from stacking old zones on top of new ones.
        loAlarmZones.Clear()

        For Each loLocation In aGrindingLocations.Where(Function(item) item.Enabled.GetValue)
            Dim loGroundSection As (Integer, Integer) = loLocation.Intersect(aSection.StartIndex, aSection.StopIndex, True)
            ' A value of -1 in either item means the location does not overlap the section, so it
            ' is skipped.
            If loGroundSection.Item1 <> -1 AndAlso loGroundSection.Item2 <> -1 Then
                AddGrindingLocation(loAlarmZones, lafLocations(loGroundSection.Item1), aMinY, lafLocations(loGroundSection.Item2), aMaxY)
            End If
        Next

        aChart.EndUpdate()
    End Sub

    Private Shared Sub AddGrindingLocation(ByVal aZones As AlarmZonesCollection, ByVal aMinX As Double, ByVal aMinY As Double,
                                           ByVal aMaxX As Double, ByVal aMaxY As Double)
        Dim loLocation As New AlarmZone()

        ' The count before adding becomes the name, so zones are named "0", "1", "2" in the order
        ' they are added. Invariant culture keeps the digits independent of locale.
        loLocation.Name = aZones.Count.ToString(Globalization.CultureInfo.InvariantCulture)
        ' SandyBrown matches the line colour used by AddGrindingLocationsLegend, tying the zones
        ' to that legend entry.
        loLocation.BackColor = Drawing.Color.SandyBrown
        loLocation.ForeColor = Drawing.Color.SandyBrown
        loLocation.Shape = AlarmZoneShapeEnum.Rectangle
        loLocation.NearExtent = aMinX
        loLocation.FarExtent = aMaxX
        loLocation.LowerExtent = aMinY
        loLocation.UpperExtent = aMaxY
        loLocation.Visible = True

        aZones.Add(loLocation)
    End Sub

    ''' <summary>
    ''' Returns a red, two-point, legend-less series drawn as a flat line. For example, aMinX 100,
    ''' aMaxX 250 and aThreshold 1.5 give points (100, 1.5) and (250, 1.5).
    ''' </summary>
    Friend Shared Function CreateWimThresholdSeries(ByVal aMinX As Double, ByVal aMaxX As Double, ByVal aThreshold As Double) As ChartDataSeries
        Dim loLocations As New ChartDataSeries

        ' Adjust the chart.
        loLocations.LegendEntry = False
        loLocations.LineStyle.Color = Drawing.Color.Red
        loLocations.LineStyle.Pattern = LinePatternEnum.Solid
        loLocations.LineStyle.Thickness = 2
        loLocations.SymbolStyle.Shape = SymbolShapeEnum.None

        ' Add data.
        loLocations.PointData.Length = 2
        loLocations.X(0) = aMinX
        loLocations.Y(0) = aThreshold
        ' The line runs level at the threshold height from aMinX to aMaxX.
        loLocations.X(1) = aMaxX
        loLocations.Y(1) = aThreshold

        Return loLocations
    End Function

    ''' <summary>
    ''' Draws the WIM index before grinding and, when the analysis was ground, after grinding. It
    ''' then adds lower and upper site-threshold lines across the before-grinding span. Without an
    ''' analysis, only an empty initialized chart is produced.
    ''' </summary>
    Public Shared Sub DrawWIMChart(ByVal aoChart As ChartEx, ByVal aAnalysis As ZaldaTix.Common.Analyses.OWL.Analysis, ByVal abPrinting As Boolean)
        Dim lafData() As Single
        Dim loResult As ZaldaTix.Common.Analyses.OWL.Results
        Dim loTemplate As ChartTemplate = Utils.GetChartTemplate(abPrinting)
        Dim lsSeries As ChartDataSeries

        Dim loSelection As ZaldaTix.Common.ExpandedSelection = aAnalysis.SelectedProfiles(0).Expand(aAnalysis.FilesReadOnly)

        ' Setup chart properties.
        aoChart.SuspendPainting()
        aoChart.Initialize(True, loTemplate)
        aoChart.Legend.Visible = True
        aoChart.ChartArea.AxisX.Text = ZaldaTix.Common.Workspace.Project.LocationText
        aoChart.ChartArea.AxisY.Text = ZaldaTix.Languages.Strings.WIMIndex
        ' An XY plot places points at their X values, which are the file locations, rather than at
        ' evenly spaced categories.
        aoChart.ChartGroups.Group0.ChartType = Chart2DTypeEnum.XYPlot
        aoChart.ChartGroups.Group0.ShowOutline = False

        ' Setup first series.
        If aAnalysis.Analyzed Then
            loResult = aAnalysis.BeforeGrindingResults
            ' The unit comes from the before-grinding result and also labels the after-grinding
            ' series.
            aoChart.ChartArea.AxisY.Text &= loResult.WIMIndexCropped.Unit.ToString(LORDATIX.Units.UnitFormat.ShortNameSpaceAndParantheses)

            ' Handle before data.
            lsSeries = aoChart.AddSeriesWithStyle("1")
            lsSeries.Label = loSelection.Title & ": " & ZaldaTix.Languages.Strings.NoGrinding
            ' A filter of 1 with EveryNth plots every point.
            lsSeries.PlotFilter = 1
            lsSeries.PlotFilterMethod = PlotFilterMethodEnum.EveryNth
            lsSeries.SymbolStyle.Shape = SymbolShapeEnum.None
            ' The locations are fetched here to capture the first and last X values for the
            ' threshold lines, so the range must yield at least one location.
            Dim lafLocations() As Double = Utils.GetLocations(loSelection.File, loResult.UncroppedStartIndex.GetValue, loResult.UncroppedStopIndex.GetValue)
            lsSeries.X.CopyDataIn(lafLocations)
            Dim ldFirstX As Double = lafLocations(0)
            Dim ldLastX As Double = lafLocations(lafLocations.Length - 1)
            Utils.AddLocationsToChart(loSelection.File, loResult.UncroppedStartIndex.GetValue, loResult.UncroppedStopIndex.GetValue, lsSeries)
            lafData = loResult.WIMIndexCropped.GetValues()
            lsSeries.Y.CopyDataIn(lafData)

            ' Handle grind data.
            If aAnalysis.Ground Then
                ' The after-grinding series uses its own uncropped range, but the threshold lines
                ' still span only the before-grinding locations.
                lsSeries = aoChart.AddSeriesWithStyle("2")
                lsSeries.Label = loSelection.Title & ": " & ZaldaTix.Languages.Strings.AfterGrinding
                lsSeries.SymbolStyle.Shape = SymbolShapeEnum.None
                loResult = aAnalysis.AfterGrindingResults
                Utils.AddLocationsToChart(loSelection.File, loResult.UncroppedStartIndex.GetValue, loResult.UncroppedStopIndex.GetValue, lsSeries)
                lafData = loResult.WIMIndexCropped.GetValues()
                lsSeries.Y.CopyDataIn(lafData)
            End If
            Dim loSiteType As ZaldaTix.Common.Analyses.OWL.OwlSiteType = aAnalysis.SiteType.GetValue
            ' MinY is read after both series are added, so it covers both data sets.
            Dim lsMinY As Double = aoChart.ChartGroups.Group0.ChartData.MinY
            Dim lsYCritLow As Double = aAnalysis.SiteThresholds.Lower(loSiteType).GetValue
            Dim lsYCritHigh As Double = aAnalysis.SiteThresholds.Upper(loSiteType).GetValue

            ' When the lowest plotted value is at or above the lower threshold, the Y axis is
            ' pinned at 0. For example, with a data minimum of 2.1 and a lower threshold of 1.5,
            ' the axis starts at 0 and the 1.5 line stays inside the plot range.
            If lsMinY >= lsYCritLow Then
                aoChart.ChartArea.AxisY.Min = 0
            End If

            ' Show events.
            Utils.ShowEventMarkers(aAnalysis.SelectedProfiles, aoChart)

            ' show thresholds
            lsSeries = CreateWimThresholdSeries(ldFirstX, ldLastX, lsYCritLow)
            ' Threshold series go straight into SeriesList rather than through AddSeriesWithStyle,
            ' so they keep the red style set by CreateWimThresholdSeries.
            aoChart.ChartGroups.Group0.ChartData.SeriesList.Add(lsSeries)

            lsSeries = CreateWimThresholdSeries(ldFirstX, ldLastX, lsYCritHigh)
            aoChart.ChartGroups.Group0.ChartData.SeriesList.Add(lsSeries)
        End If

        ' Finish up.
        aoChart.ArrangeElements()
        aoChart.FormatAxisAnnotation(AxisIdEnum.X)
        aoChart.FormatAxisAnnotation(AxisIdEnum.Y)
        aoChart.ResumePainting()
    End Sub

    ''' <summary>
    ''' Adds a series with no points, so nothing is plotted; it exists only to give the
    ''' grinding-location zones a legend entry in their colour.
    ''' </summary>
    Friend Shared Sub AddGrindingLocationsLegend(ByVal aSeries As ChartDataSeriesCollection)
        Dim loSeries As ChartDataSeries = aSeries.AddNewSeries

        loSeries.Label = "Grinding locations"
        loSeries.LegendEntry = True
        loSeries.LineStyle.Color = Drawing.Color.SandyBrown
        loSeries.SymbolStyle.Shape = SymbolShapeEnum.None
    End Sub

    ''' <summary>
    ''' Adds one styled series: X values come from the file's locations over the result's uncropped
    ''' range, and Y values come from the cropped values. DrawComparison calls this for both
    ''' grinding states.
    ''' </summary>
    Friend Shared Sub DrawProfile(ByVal aoChart As ChartEx, ByVal aoResult As ZaldaTix.Common.WavelengthFilterResults, ByVal aoFile As DataFile, ByVal asLabel As String)
        ' Create series.
        Dim loSeries As ChartDataSeries = aoChart.AddSeriesWithStyle()
        loSeries.Label = asLabel

        Utils.AddLocationsToChart(aoFile, aoResult.UncroppedStartIndex.GetValue, aoResult.UncroppedStopIndex.GetValue, loSeries)

        ' set values
        Dim lafValues() As Single = aoResult.CroppedValues.GetValues(ZaldaTix.Common.Workspace.Project.ElevationUnit)
        loSeries.Y.CopyDataIn(lafValues)
    End Sub
End Class
End Namespace
