' Plots the OWL WIM index of the first selected profile against location. It adds
' grinding-location lines and horizontal lines at the lower and upper thresholds for the
' analysis's site type. Axis titles and the XY plot type are set on every draw, but series are
' added only when the analysis is analyzed. The Y range is recorded after the WIM series and
' before the threshold series. The grinding lines therefore span the WIM data, and the thresholds
' may fall outside that range.
Imports C1.Win.C1Chart
Imports ZaldaTix.Common
Imports ZaldaTix.Common.Analyses.OWL
Imports ZaldaTix.Common.Workspace
Imports LORDATIX.Units
Imports LORDATIX.UI.Win

Namespace Analyses.OWL
    Public Class GrindingWimChart

#Region "Private Members"

        ''' <summary>
        ''' The extreme starting values mark "no data yet" until an analyzed draw replaces them.
        ''' </summary>
        Private _DataMinY As Double = Double.MaxValue
        Private _DataMaxY As Double = Double.MinValue

#End Region

#Region "Public Properties"

        Public Property DataMinY As Double
            Get
                Return _DataMinY
            End Get
            Private Set(value As Double)
                _DataMinY = value
            End Set
        End Property

        Public Property DataMaxY As Double
            Get
                Return _DataMaxY
            End Get
            Private Set(value As Double)
                _DataMaxY = value
            End Set
        End Property

#End Region

#Region "Public"

        Public Sub Draw(aAnalysis As ZaldaTix.Common.Analyses.OWL.Analysis, aoChart As ChartEx, abPrinting As Boolean)

            aoChart.SuspendPainting()
            aoChart.Initialize(True, Utils.GetChartTemplate(abPrinting))
            aoChart.Legend.Visible = True

            aoChart.ChartArea.AxisX.Text = Workspace.Project.LocationText
            aoChart.ChartArea.AxisY.Text = Languages.Strings.WIMIndex
            aoChart.ChartGroups.Group0.ChartType = Chart2DTypeEnum.XYPlot
            aoChart.ChartGroups.Group0.ShowOutline = False

            If aAnalysis.Analyzed Then
                Dim loSeries As ChartDataSeries
                Dim loExpandedProfile As ExpandedSelection = aAnalysis.SelectedProfiles(0).Expand(aAnalysis.FilesReadOnly)
                Dim loResults As ZaldaTix.Common.Analyses.OWL.Results = aAnalysis.BeforeGrindingResults

                loSeries = aoChart.AddSeriesWithStyle("1")
                loSeries.Label = loExpandedProfile.Title
                ' EveryNth with a filter of 1 keeps every point, so no samples are dropped from
                ' the plot.
                loSeries.PlotFilter = 1
                loSeries.PlotFilterMethod = PlotFilterMethodEnum.EveryNth
                loSeries.SymbolStyle.Shape = SymbolShapeEnum.None

                ' The x values come from the uncropped start and stop indices, while the y values
                ' come from WIMIndexCropped. The series pairs them by position.
                Dim ladLocations() As Double = Utils.GetLocations(loExpandedProfile.File, loResults.UncroppedStartIndex.GetValue, loResults.UncroppedStopIndex.GetValue)

                loSeries.X.CopyDataIn(ladLocations)

                Dim lafWimValues() As Single = loResults.WIMIndexCropped.GetValues
                loSeries.Y.CopyDataIn(lafWimValues)

                ' The unit suffix is appended to the WIMIndex title set earlier, so it is added
                ' only when there is data.
                aoChart.ChartArea.AxisY.Text &= loResults.WIMIndexCropped.Unit.ToString(LORDATIX.Units.UnitFormat.ShortNameSpaceAndParantheses)

                Dim loSiteType As OwlSiteType = aAnalysis.SiteType.GetValue
                ' Both thresholds are indexed by the same site type, giving the pair of bounds for
                ' this site.
                Dim ldLow As Double = aAnalysis.SiteThresholds.Lower(loSiteType).GetValue
                Dim ldHigh As Double = aAnalysis.SiteThresholds.Upper(loSiteType).GetValue

                'determine data bounds
                DataMinY = aoChart.ChartGroups.Group0.ChartData.MinY
                DataMaxY = aoChart.ChartGroups.Group0.ChartData.MaxY

                ' When every plotted value is at or above the lower threshold, the axis is pinned
                ' to 0. For example, with a lower threshold of 1.0 and a data minimum of 1.3, the
                ' axis starts at 0. Otherwise the minimum is left as it was.
                If DataMinY >= ldLow Then
                    aoChart.ChartArea.AxisY.Min = 0
                End If

                Utils.ShowEventMarkers(aAnalysis.SelectedProfiles, aoChart)

                '-------------------------------------
                ' Draw vertical lines where grinding occurs at that location
                '-------------------------------------

                Dim loSelection As ExpandedSelection = aAnalysis.SelectedProfiles(0).Expand(aAnalysis.FilesReadOnly)
                Charts.DrawGrindingLocations(aoChart, loSelection.File, loSelection.Section, aAnalysis.SelectedGrindingStrategy.GrindingLocations, DataMinY, DataMaxY)

                '---------------------------------------------------
                'Draw threshold lines
                '---------------------------------------------------
                Dim ldFirstX As Double = ladLocations(0)
                ' The first and last locations set the horizontal extent of the threshold lines,
                ' so ladLocations needs at least one element.
                Dim ldLastX As Double = ladLocations(ladLocations.Length - 1)

                loSeries = Charts.CreateWimThresholdSeries(ldFirstX, ldLastX, ldLow)
                aoChart.ChartGroups.Group0.ChartData.SeriesList.Add(loSeries)

                loSeries = Charts.CreateWimThresholdSeries(ldFirstX, ldLastX, ldHigh)
                aoChart.ChartGroups.Group0.ChartData.SeriesList.Add(loSeries)

            End If

            ' Layout and axis formatting run even when the analysis is not analyzed, so an empty
            ' chart still shows its titled axes.
            aoChart.ArrangeElements()
            aoChart.FormatAxisAnnotation(AxisIdEnum.X)
            aoChart.FormatAxisAnnotation(AxisIdEnum.Y)
            aoChart.ResumePainting()

        End Sub

#End Region

    End Class

End Namespace
