' Draws the surface deviation chart for the project's RSE analysis: one series per selected
' profile with its cropped deviation values, a RoyalBlue band between minus and plus the deviation
' threshold, and event markers. The band reads the X range of the series already added, so it
' comes after the profile loop, and painting stays suspended for the whole rebuild.
Imports ZaldaTix.Common.Analyses.RSE
Imports C1.Win.C1Chart
Imports ZaldaTix.Win.Utils
Imports LORDATIX.UI.Win
Imports LORDATIX
Imports System.Drawing

Namespace RSE

    Public NotInheritable Class Charts

#Region "Constructors"

        ''' <summary>
        ''' Private so the class is never instantiated; its one routine is shared.
        ''' </summary>
        Private Sub New()
        End Sub

#End Region

#Region "Public Methods"

        ''' <summary>
        ''' Draws a chart showing the output profile.
        ''' </summary>
        ''' <param name="aoChart">The chart.</param>
        ''' <history>
        ''' 01/24/2017    Added Printing Support
        ''' </history>
        Public Shared Sub DrawChart(ByVal aoChart As ChartEx, abPrinting As Boolean)

            Dim loAnalysis As ZaldaTix.Common.Analyses.RSE.Analysis = CType(ZaldaTix.Common.Application.Project.Analyses.Item(ZaldaTix.Common.AnalysisType.eAnalysisType.RSE), ZaldaTix.Common.Analyses.RSE.Analysis)
            Dim loChartTemplate As ChartTemplate = GetChartTemplate(abPrinting)

            aoChart.SuspendPainting()

            ' The chart is initialized even without results; the legend is shown only once results
            ' exist.
            aoChart.Initialize(True, loChartTemplate)

            ' Set Up Chart
            If loAnalysis.Analyzed Then
                aoChart.Legend.Visible = True
            End If

            aoChart.ChartArea.AxisX.Text = ZaldaTix.Common.Application.Project.LocationText

            aoChart.ChartArea.AxisY.Text = My.Resources.Strings.SurfaceDeviation & loAnalysis.DeviationThreshold.Unit.ToString(eUnitFormat.eFString)

            ' Iterate through selected profiles
            For Each loSelectedProfile As ZaldaTix.Common.SelectedProfile In loAnalysis.SelectedProfiles
                ' Each selected profile is expanded against the analysis's read-only files to get
                ' its file and title, and its result is found by the same key.
                Dim loExpanded As ZaldaTix.Common.ExpandedSelection = loSelectedProfile.Expand(loAnalysis.FilesReadOnly())
                Dim loResult As Result = loAnalysis.Results(loSelectedProfile.Key)
                Dim loSeries As ChartDataSeries

                loSeries = aoChart.AddSeriesWithStyle(loSelectedProfile.Key)
                loSeries.Label = loExpanded.Title
                ' The file and uncropped start and stop indices are passed first, then the cropped
                ' deviation values fill Y.
                AddChartSeries(loExpanded.File, loResult.UncroppedStartIndex.GetValue, loResult.UncroppedStopIndex.GetValue, loSeries)
                Dim loArray() As Single = loResult.DeviationCropped.GetValues()
                loSeries.Y.CopyDataIn(loArray)

            Next

            ' Procedural code for Alarm Zone
            If loAnalysis.DeviationThreshold.GetValue <> 0 Then
                ' Add new zone object in first alarm zone in collection
                Dim lo1stAlarmZone As AlarmZone = aoChart.ChartArea.PlotArea.AlarmZones.AddNewZone
                ' Add color 
                lo1stAlarmZone.BackColor = Color.RoyalBlue
                lo1stAlarmZone.ForeColor = Color.RoyalBlue
                ' Add shape style
                lo1stAlarmZone.Shape = AlarmZoneShapeEnum.Rectangle
                ' Define rectangle region for alarm zone
                lo1stAlarmZone.NearExtent = aoChart.ChartGroups.Group0.ChartData.MinX
                ' The band covers the X range of the profile series and runs from minus to plus
                ' the threshold, so a threshold of 2 shades -2 to 2; a zero threshold adds no
                ' band.
                lo1stAlarmZone.FarExtent = aoChart.ChartGroups.Group0.ChartData.MaxX
                lo1stAlarmZone.LowerExtent = -loAnalysis.DeviationThreshold.GetValue
                lo1stAlarmZone.UpperExtent = loAnalysis.DeviationThreshold.GetValue
                lo1stAlarmZone.Visible = True
            End If

            ' Plot Event markers
            ShowEventMarkers(loAnalysis.SelectedProfiles, aoChart)
            ' Layout is arranged after the band and event markers exist, then both axes are
            ' formatted.
            aoChart.ArrangeElements()

            aoChart.FormatAxisAnnotation(AxisIdEnum.X)
            aoChart.FormatAxisAnnotation(AxisIdEnum.Y)

            ' Matches the SuspendPainting at the start; the method has no early exit in between.
            aoChart.ResumePainting()

        End Sub

#End Region

    End Class

End Namespace
