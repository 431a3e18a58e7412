' Draws the OWL elevation comparison chart and the grinding-location chart for the first selected
' profile. DrawComparison resets the chart and adds up to two elevation series through DrawSeries,
' before grinding and optionally after grinding, then labels them by their position in the series
' list. DrawGrindingLocations overlays shaded rectangles for the enabled grinding locations of the
' selected strategy. It maps their indices onto the first series' X values, so that series must
' already be drawn. DrawGrindingLocationsChart chains these steps: comparison without ground data,
' then the overlay, event markers and a legend-only entry for the zones.
Option Strict On
Option Explicit On
Option Infer Off

Imports C1.Win.C1Chart
Imports LORDATIX
Imports LORDATIX.UI.Win
Imports ZaldaTix.Common
Imports ZaldaTix.Common.Analyses.Grinding
Imports Anlz = ZaldaTix.Common.Analyses.OWL
Imports L = ZaldaTix.Win.Analyses.My.Resources.Strings

Namespace OWL
    ''' <summary>
    ''' Helper class to draw OWL charts
    ''' </summary>
    Public NotInheritable Class Charts

        Private Sub New()
            '.Constructor
        End Sub

        ''' <summary>Draws the standard report elevation chart</summary>
        ''' <param name="aoChart">Chart to be drawn</param>
        ''' <param name="abShowGroundData">Flag to hide the ground data if desired.</param>
        ''' <param name="abPrinting">Prepare the graph for printing.</param>
        Public Shared Sub DrawComparison(ByVal aoChart As ChartEx, ByVal abShowGroundData As Boolean, ByVal abPrinting As Boolean)
            Dim loTemplate As ChartTemplate = Utils.GetChartTemplate(abPrinting)

            Dim loAnalysis As Anlz.Analysis = CType(Application.Project.Analyses(AnalysisType.eAnalysisType.owl), Anlz.Analysis)
            aoChart.SuspendPainting()
            aoChart.Initialize(True, loTemplate)

            aoChart.Legend.Visible = True

            ' set labels
            aoChart.ChartArea.AxisX.Text = Application.Project.LocationText

            If loAnalysis.Analyzed Then
                DrawSeries(aoChart, loAnalysis.BeforeGrindingResults, abPrinting)
                ' The code assumes the before-grinding series is the first one in Group0, hence
                ' index 0.
                With aoChart.ChartGroups.Group0.ChartData.SeriesList(0)
                    .Label &= " - " & L.NoGrinding & ")"
                End With
            End If

            ' abShowGroundData lets callers drop the after-grinding curve even when ground results
            ' exist.
            If abShowGroundData AndAlso loAnalysis.Ground Then
                DrawSeries(aoChart, loAnalysis.AfterGrindingResults, abPrinting)

                ' Index 1 is the after-grinding series only when the before-grinding series was
                ' added at index 0 just above.
                With aoChart.ChartGroups.Group0.ChartData.SeriesList(1)
                    .Label &= " - " & L.AfterGrinding & ")"
                End With
            End If

            ' Events are drawn here only when the project setting asks for them.
            If Application.Project.ShowEvents.GetValue() Then
                Utils.ShowEventMarkers(loAnalysis.SelectedProfiles, aoChart)
            End If

            aoChart.UpdateImage()
            aoChart.FormatAxisAnnotation(AxisIdEnum.X)
            aoChart.FormatAxisAnnotation(AxisIdEnum.Y)

            aoChart.ResumePainting()
        End Sub

        ''' <summary>
        ''' Adds one elevation series for the given results. The Y-axis text is rewritten with the
        ''' same label on every call, and values are fetched in the project elevation unit, so the
        ''' label and the data agree.
        ''' </summary>
        Private Shared Sub DrawSeries(ByVal aoChart As ChartEx, ByVal aoResults As Anlz.Results, ByVal abPrinting As Boolean)

            Dim loAnalysis As Anlz.Analysis = CType(Application.Project.Analyses(AnalysisType.eAnalysisType.owl), Anlz.Analysis)
            Dim loExProfile As ExpandedSelection = loAnalysis.SelectedProfiles(0).Expand(loAnalysis.FilesReadOnly)
            aoChart.ChartArea.AxisY.Text = L.Elevation & UnitConversion.Unit(Application.Project.ElevationUnit).ToString(eUnitFormat.Abbreviated)

            Dim loSeries As ChartDataSeries = aoChart.AddSeriesWithStyle()
            loSeries.Display = SeriesDisplayEnum.ExcludeHoles
            loSeries.Label = loExProfile.Title
            ' X comes from the locations of the uncropped start and stop indices in the first
            ' profile's file; Y comes from the cropped comparison profile.
            Utils.SetDataSeriesLocation(loExProfile.File, aoResults.ComparisonProfile.UncroppedStartIndex.GetValue, aoResults.ComparisonProfile.UncroppedStopIndex.GetValue, loSeries)
            loSeries.Y.CopyDataIn(aoResults.ComparisonProfile.CroppedValues.GetValues(Application.Project.ElevationUnit))
        End Sub

        ''' <summary>
        ''' Draws the grinding locations
        ''' </summary>
        ''' <param name="aoChart">Chart to be drawn</param>
        Public Shared Sub DrawGrindingLocations(ByVal aoChart As ChartEx)
            Dim loAnalysis As Anlz.Analysis = CType(Application.Project.Analyses(AnalysisType.eAnalysisType.owl), Anlz.Analysis)
            aoChart.SuspendPainting()

            ' Existing zones are cleared first, so repeated calls replace the overlay instead of
            ' stacking it.
            aoChart.ChartArea.PlotArea.AlarmZones.Clear()
            ' Grinding location indices share the uncropped index space of the series start, so
            ' subtracting this start turns them into positions in the X array.
            Dim liStartIndex As Integer = loAnalysis.BeforeGrindingResults.ComparisonProfile.UncroppedStartIndex.GetValue
            If loAnalysis.GrindingSetup.SelectedStrategy IsNot Nothing Then
                ' The X values of series 0 are copied out as a Single array; this needs that
                ' series to exist.
                Dim lfValues As Single() = CType(aoChart.ChartGroups.Group0.ChartData.SeriesList(0).X.CopyDataOut(GetType(Single)), Single())
                For Each loLoc As GrindingLocation In loAnalysis.GrindingSetup.SelectedStrategy.GrindingLocations
                    If loLoc.Enabled.GetValue Then
                        Dim loZone As AlarmZone = aoChart.ChartArea.PlotArea.AlarmZones.AddNewZone()
                        loZone.BackColor = Color.SandyBrown
                        loZone.ForeColor = Color.SandyBrown
                        loZone.Shape = AlarmZoneShapeEnum.Rectangle
                        ' For example, a series starting at index 100 and a location spanning 150
                        ' to 180 reads X values at positions 50 and 80. Positions outside the
                        ' array would raise an index exception.
                        loZone.NearExtent = lfValues(loLoc.StartIndex.GetValue - liStartIndex)
                        loZone.FarExtent = lfValues(loLoc.StopIndex.GetValue - liStartIndex)
                        ' Each zone spans the full Y range of the plotted data.
                        loZone.LowerExtent = aoChart.ChartGroups.Group0.ChartData.MinY
                        loZone.UpperExtent = aoChart.ChartGroups.Group0.ChartData.MaxY
                        loZone.Visible = True
                    End If
                Next
            End If

            aoChart.ResumePainting()

        End Sub

        Public Shared Sub DrawGrindingLocationsChart(ByVal aoChart As ChartEx, ByVal abPrinting As Boolean)
            Dim loTemplate As ChartTemplate = Utils.GetChartTemplate(abPrinting)

            Dim loAnalysis As Anlz.Analysis = CType(Application.Project.Analyses(AnalysisType.eAnalysisType.owl), Anlz.Analysis)
            aoChart.SuspendPainting()
            aoChart.Initialize(True, loTemplate)
            If loAnalysis.Analyzed Then

                ' set labels
                aoChart.ChartArea.AxisX.Text = Application.Project.LocationText


                aoChart.ChartArea.AxisY2.Min = 0
                aoChart.ChartArea.AxisY2.Max = 1

                aoChart.ChartArea.AxisY2.Visible = False

                ' add profiles
                DrawComparison(aoChart, False, abPrinting)

                ' Must run after DrawComparison, because it reads the X values of the series just
                ' drawn.
                DrawGrindingLocations(aoChart)

                Utils.ShowEventMarkers(loAnalysis.SelectedProfiles, aoChart)

                ' This series has no points, only a sandy-brown line style and a legend entry,
                ' giving the alarm zones a legend key in the matching colour.
                Dim series As ChartDataSeries = aoChart.ChartGroups.Group0.ChartData.SeriesList.AddNewSeries()
                series.Label = L.GrindingLocations
                series.LegendEntry = True
                series.LineStyle.Color = Color.SandyBrown
                series.SymbolStyle.Shape = SymbolShapeEnum.None

                aoChart.ArrangeElements()
                aoChart.FormatAxisAnnotation(AxisIdEnum.X)
                aoChart.FormatAxisAnnotation(AxisIdEnum.Y)
            End If
            aoChart.ResumePainting()


        End Sub
    End Class
End Namespace
