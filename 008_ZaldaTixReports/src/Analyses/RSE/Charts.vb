' Draws the rolling-straightedge chart from the project's RSE analysis. It adds one series per
' selected profile, plotting the cropped deviation against file locations, plus an optional shaded
' band for the allowed deviation. Painting is suspended while the series, alarm zone and event
' markers are added. It resumes only after layout and axis formatting.
Imports LORDATIX.Common
Imports LORDATIX.Profiles
Imports LORDATIX.Reports
Imports LORDATIX.UI.Win

Namespace Analyses.RSE

  Public NotInheritable Class Charts

#Region "Private Sub New()"

    ''' <summary>
    ''' The private constructor keeps the class from being instantiated, so only its shared method
    ''' is used.
    ''' </summary>
    Private Sub New()

    End Sub

#End Region

#Region "Public Shared Sub DrawChart(ByVal aoChart As ChartEx, ByVal abPrinting As Boolean)"

    ''' <summary>
    ''' Takes the analysis from the workspace rather than from a parameter; abPrinting only chooses
    ''' the chart template.
    ''' </summary>
    Public Shared Sub DrawChart(ByVal aoChart As ChartEx, ByVal abPrinting As Boolean)

      ' The bounds start at opposite extremes so the first series sets both. They then widen to
      ' the leftmost first location and the rightmost last location across all series.
      Dim lnChartLeft As Double = Double.MaxValue
      Dim lnChartRight As Double = Double.MinValue
      Dim loAnalysis As ZaldaTix.Common.Analyses.RSE.Analysis
      Dim loChartTemplate As ChartTemplate

      loAnalysis = CType(ZaldaTix.Common.Workspace.Project.Analyses(ZaldaTix.Common.eAnalysisType.RollingStraightedge), ZaldaTix.Common.Analyses.RSE.Analysis)

      loChartTemplate = Utils.GetChartTemplate(abPrinting)
      aoChart.SuspendPainting()
      aoChart.Initialize(True, loChartTemplate)
      If loAnalysis.Analyzed Then aoChart.Legend.Visible = True
      aoChart.ChartArea.AxisX.Text = ZaldaTix.Common.Workspace.Project.LocationText
      aoChart.ChartArea.AxisY.Text = ZaldaTix.Languages.Strings.SurfaceDeviation & loAnalysis.DeviationThreshold.Unit.ToString(LORDATIX.Units.UnitFormat.ShortNameSpaceAndParantheses)

      For Each loSelection As ZaldaTix.Common.SelectedProfile In loAnalysis.SelectedProfiles
        Dim loExpandedSelection As ZaldaTix.Common.ExpandedSelection

        loExpandedSelection = loSelection.Expand(loAnalysis.FilesReadOnly)

        Dim loResult As ZaldaTix.Common.Analyses.RSE.Result = loAnalysis.Results(loSelection.Key)
        ' X positions cover the uncropped index range and Y values come from DeviationCropped;
        ' both arrays are copied into the series as they are.
        Dim lnStartIndex As Integer = loResult.UncroppedStartIndex.GetValue
        Dim lnStopIndex As Integer = loResult.UncroppedStopIndex.GetValue

        Dim loSeries As C1.Win.C1Chart.ChartDataSeries = aoChart.AddSeriesWithStyle(loSelection.Key)
        loSeries.Label = loExpandedSelection.Title

        Dim lnX() As Double = Utils.GetLocations(loExpandedSelection.File, lnStartIndex, lnStopIndex)
        loSeries.X.CopyDataIn(lnX)
        lnChartLeft = Math.Min(lnChartLeft, lnX(0))
        lnChartRight = Math.Max(lnChartRight, lnX(lnX.Length - 1))

        Dim lnY() As Single = loResult.DeviationCropped.GetValues()
        loSeries.Y.CopyDataIn(lnY)
      Next loSelection

      ' A zero threshold draws no band. Otherwise the band spans all plotted locations and runs
      ' symmetrically, so a threshold of 3 shades from -3 to 3.
      If loAnalysis.DeviationThreshold.GetValue() <> 0 Then
        Dim loAlarm As C1.Win.C1Chart.AlarmZone
        loAlarm = aoChart.ChartArea.PlotArea.AlarmZones.AddNewZone
        loAlarm.BackColor = Color.RoyalBlue
        loAlarm.ForeColor = Color.RoyalBlue
        loAlarm.Shape = C1.Win.C1Chart.AlarmZoneShapeEnum.Rectangle
        loAlarm.NearExtent = lnChartLeft
        loAlarm.FarExtent = lnChartRight
        loAlarm.LowerExtent = -loAnalysis.DeviationThreshold.GetValue
        loAlarm.UpperExtent = loAnalysis.DeviationThreshold.GetValue
        loAlarm.Visible = True
      End If

      Utils.ShowEventMarkers(loAnalysis.SelectedProfiles, aoChart)

      aoChart.ArrangeElements()
      aoChart.FormatAxisAnnotation(C1.Win.C1Chart.AxisIdEnum.X)
      aoChart.FormatAxisAnnotation(C1.Win.C1Chart.AxisIdEnum.Y)

      aoChart.ResumePainting()

    End Sub

#End Region

  End Class

End Namespace
