' Builds the C1 charts for the automated faulting analysis of the current workspace project. Each
' shared method looks up that analysis in the project and resolves a selection key to an expanded
' selection, whose data file turns sample indices into distances or mileposts. It then
' re-initializes the given chart from a screen or print template and sets the axis titles. It adds
' series built from the selection's segments or from one segment's joints, and overlays event
' markers. All chart changes made after SuspendPainting finish with ResumePainting, so the chart
' repaints once with the complete content.
Imports System.Drawing
Imports LORDATIX.Units
Imports C1.Win.C1Chart
Imports ZaldaTix.Common
Imports ZaldaTix.Common.Analyses.AFM
Imports ZaldaTix.Languages
Imports LORDATIX.Profiles
Imports LORDATIX.UI.Win

Namespace Analyses.AFM
    ''' <summary>
    ''' Holds only shared chart-building methods and cannot be inherited, so callers use it without
    ''' creating an instance.
    ''' </summary>
    Public NotInheritable Class Charts

        ''' <summary>
        ''' Private so that no instance can be created from outside the class.
        ''' </summary>
        Private Sub New()
            MyBase.New()
        End Sub

#Region "ChartProfileAccumulatedFaulting"
        ''' <summary>
        ''' Plots accumulated faulting per segment as flat area blocks along the route. Each segment
        ''' of the selection becomes its own two-point series. The selection key is used directly as
        ''' an indexer on ActualSelections and Segments, so it has to be present in both.
        ''' </summary>
        Public Shared Sub ChartProfileAccumulatedFaulting(ByVal aoChart As LORDATIX.UI.Win.ChartEx, ByVal asSelectionKey As String, _
            ByVal abPrinting As Boolean)

            ' The template depends on whether the chart is for printing or for the screen.
            Dim loTemplate As ChartTemplate = Utils.GetChartTemplate(abPrinting)
            Dim loAfmAnalysis As Common.Analyses.AFM.Analysis = CType(Common.Workspace.Project.Analyses(eAnalysisType.AutomatedFaulting), Common.Analyses.AFM.Analysis)
            Dim loSelectionUnits As eUnit
            Dim loDataFile As LORDATIX.Profiles.DataFile

            ' This unit only builds the Y axis title: millimetres when the workspace uses metric,
            ' inches otherwise.
            If Common.Workspace.Options.UseMetric Then
                loSelectionUnits = eUnit.Millimeters
            Else
                loSelectionUnits = eUnit.Inches
            End If

            ' Painting is held off while the series are rebuilt and is resumed at the end of the
            ' method, so the chart is drawn once instead of after each change.
            aoChart.SuspendPainting()
            ' Initialize clears the previous content and applies the template. The axis settings
            ' below come after it so that they apply to the freshly initialized chart.
            aoChart.Initialize(True, loTemplate)

            aoChart.Legend.Visible = False
            aoChart.ChartArea.AxisX.Text = Common.Workspace.Project.LocationText
            aoChart.ChartArea.AxisX.GridMajor.Visible = False
            ' The Y axis is pinned at zero and its top is scaled to the data.
            aoChart.ChartArea.AxisY.Min = 0
            aoChart.ChartArea.AxisY.AutoMax = True
            aoChart.ChartArea.AxisY.Text = Strings.AccumulatedFaulting & UnitConversion.Units(loSelectionUnits).ToString(UnitFormat.ShortNameSpaceAndParantheses)
            aoChart.ChartGroups.Group0.ChartType = Chart2DTypeEnum.Area

            ' The data file of the expanded selection converts segment start and stop indices into
            ' X locations.
            loDataFile = loAfmAnalysis.ActualSelections(asSelectionKey).Expand(loAfmAnalysis.FilesReadOnly).File

            ' For example, a segment from index 100 to 200 with accumulated faulting 3.2 gives
            ' points (location of 100, 3.2) and (location of 200, 3.2), a flat block over that
            ' stretch.
            For Each loSegment As Common.Analyses.AFM.Segment In loAfmAnalysis.Segments(asSelectionKey)

                With aoChart.ChartGroups.Group0.ChartData.SeriesList.AddNewSeries()
                    .LegendEntry = False
                    .LineStyle.Color = Color.SandyBrown
                    .PointData.Length = 2
                    .X(0) = Utils.GetLocationValue(loDataFile, loSegment.StartIndex.GetValue)
                    .X(1) = Utils.GetLocationValue(loDataFile, loSegment.StopIndex.GetValue)
                    .Y(0) = loSegment.AccumulatedFaulting.GetValue
                    .Y(1) = loSegment.AccumulatedFaulting.GetValue
                End With

            Next

            ' Event markers are drawn on top of the segment blocks.
            Utils.ShowEventMarkers(loAfmAnalysis.SelectedProfiles, aoChart)

            ' This chart calls UpdateImage before formatting the axis annotations, while the other
            ' charts here call ArrangeElements.
            aoChart.UpdateImage()
            aoChart.FormatAxisAnnotation(AxisIdEnum.X)
            aoChart.FormatAxisAnnotation(AxisIdEnum.Y)
            aoChart.ResumePainting()

        End Sub
#End Region

#Region "ChartProfileMaxFaulting"
        ''' <summary>
        ''' Same layout as the accumulated faulting chart, but each segment block takes its height
        ''' from the segment's maximum faulting.
        ''' </summary>
        Public Shared Sub ChartProfileMaxFaulting(ByVal aoChart As LORDATIX.UI.Win.ChartEx, ByVal asSelectionKey As String, _
            ByVal abPrinting As Boolean)

            Dim loTemplate As ChartTemplate = Utils.GetChartTemplate(abPrinting)
            Dim loAfmAnalysis As Common.Analyses.AFM.Analysis = CType(Common.Workspace.Project.Analyses(eAnalysisType.AutomatedFaulting), Common.Analyses.AFM.Analysis)
            Dim loSelectionUnits As eUnit
            Dim loDataFile As LORDATIX.Profiles.DataFile

            If Common.Workspace.Options.UseMetric Then
                loSelectionUnits = eUnit.Millimeters
            Else
                loSelectionUnits = eUnit.Inches
            End If

            aoChart.SuspendPainting()
            aoChart.Initialize(True, loTemplate)

            aoChart.Legend.Visible = False
            aoChart.ChartArea.AxisX.GridMajor.Visible = False
            aoChart.ChartArea.AxisX.Text = Common.Workspace.Project.LocationText
            aoChart.ChartArea.AxisY.Min = 0
            aoChart.ChartArea.AxisY.AutoMax = True
            aoChart.ChartArea.AxisY.Text = Strings.MaximumFaulting & UnitConversion.Units(loSelectionUnits).ToString(UnitFormat.ShortNameSpaceAndParantheses)
            aoChart.ChartGroups.Group0.ChartType = Chart2DTypeEnum.Area

            loDataFile = loAfmAnalysis.ActualSelections(asSelectionKey).Expand(loAfmAnalysis.FilesReadOnly).File

            For Each loSegment As Common.Analyses.AFM.Segment In loAfmAnalysis.Segments(asSelectionKey)

                With aoChart.ChartGroups.Group0.ChartData.SeriesList.AddNewSeries()
                    .LegendEntry = False
                    .LineStyle.Color = Color.SandyBrown
                    .PointData.Length = 2
                    .X(0) = Utils.GetLocationValue(loDataFile, loSegment.StartIndex.GetValue)
                    .X(1) = Utils.GetLocationValue(loDataFile, loSegment.StopIndex.GetValue)
                    .Y(0) = loSegment.MaximumFaulting.GetValue
                    .Y(1) = loSegment.MaximumFaulting.GetValue
                End With

            Next

            Utils.ShowEventMarkers(loAfmAnalysis.SelectedProfiles, aoChart)

            aoChart.ArrangeElements()
            aoChart.FormatAxisAnnotation(AxisIdEnum.X)
            aoChart.FormatAxisAnnotation(AxisIdEnum.Y)
            aoChart.ResumePainting()

        End Sub
#End Region

#Region "ChartJointFaulting"
        ''' <summary>
        ''' Draws each joint of one segment as a candle. Joints with positive faulting go into one
        ''' series and joints with negative faulting into another. Joints with zero faulting pass
        ''' neither sign test and are left out.
        ''' </summary>
        Public Shared Sub ChartJointFaulting(ByVal aoChart As LORDATIX.UI.Win.ChartEx, ByVal asSelectionKey As String, _
            ByVal asSegmentKey As String, ByVal abPrinting As Boolean)

            Dim loTemplate As ChartTemplate = Utils.GetChartTemplate(abPrinting)
            Dim loUnit As eUnit = Common.Workspace.Project.DistanceUnit
            Dim loAfmAnalysis As Common.Analyses.AFM.Analysis = CType(Common.Workspace.Project.Analyses(eAnalysisType.AutomatedFaulting), Common.Analyses.AFM.Analysis)
            Dim loSelectionUnits As eUnit
            Dim loDataFile As DataFile
            ' Decides whether joint X positions are mileposts or distances in the project distance
            ' unit.
            Dim lbUsingMileposts As Boolean = Common.Workspace.Project.UsingMileposts.GetValue
            Dim loSelection As Common.SelectedProfile = Nothing
            Dim loExpanded As Common.ExpandedSelection
            Dim loSegments As Common.Analyses.AFM.SegmentCollection = Nothing
            Dim loSegment As Common.Analyses.AFM.Segment = Nothing
            ' The three lookups are chained with AndAlso, so each runs only after the one before
            ' it found its key. If the selection, its segment collection or the segment is
            ' missing, the chart is still re-initialized, which clears earlier series, and the
            ' method returns.
            If loAfmAnalysis.ActualSelections.TryGetValue(asSelectionKey, loSelection) AndAlso loAfmAnalysis.Segments.TryGetValue(asSelectionKey, loSegments) AndAlso loSegments.TryGetValue(asSegmentKey, loSegment) Then
                loExpanded = loSelection.Expand(loAfmAnalysis.FilesReadOnly)
            Else
                aoChart.Initialize(True, loTemplate)
                Return
            End If

            If Common.Workspace.Options.UseMetric Then
                loSelectionUnits = eUnit.Millimeters
            Else
                loSelectionUnits = eUnit.Inches
            End If

            aoChart.SuspendPainting()
            aoChart.Initialize(True, loTemplate)

            aoChart.Legend.Visible = False
            aoChart.ChartArea.AxisX.Text = Common.Workspace.Project.LocationText
            aoChart.ChartArea.Inverted = False
            aoChart.ChartArea.AxisY.Text = Strings.Faulting & UnitConversion.Units(loSelectionUnits).ToString(UnitFormat.ShortNameSpaceAndParantheses)
            ' In candle mode each point reads Y as open, Y1 as high, Y2 as low and Y3 as close.
            aoChart.ChartGroups.Group0.ChartType = Chart2DTypeEnum.Candle

            Dim loList As New List(Of Double)
            Dim loOpenList As New List(Of Double)
            Dim loHighList As New List(Of Double)
            Dim loLowList As New List(Of Double)
            Dim loCloseList As New List(Of Double)

            loDataFile = loExpanded.File

            ' For a positive joint, open and close both equal the faulting and high and low are
            ' zero. For example, 2.5 mm gives open 2.5, high 0, low 0, close 2.5, which draws a
            ' body from 0 up to 2.5.
            For Each loJoint As AfmJoint In loSegment.Joints

                ' The sign is tested on the value without a unit argument. Only the values stored
                ' in the lists are converted to the selection unit.
                If loJoint.Faulting.GetValue > 0 Then
                    If lbUsingMileposts Then
                        loList.Add(loDataFile.GetMilepost(loJoint.LocationIndex.GetValue))
                    Else
                        loList.Add(loDataFile.GetDistance(loJoint.LocationIndex.GetValue, loUnit))
                    End If

                    loOpenList.Add(loJoint.Faulting.GetValue(loSelectionUnits))
                    loHighList.Add(0)
                    loLowList.Add(0)
                    loCloseList.Add(loJoint.Faulting.GetValue(loSelectionUnits))
                End If

            Next

            ' Makes the candle bodies filled rather than transparent.
            aoChart.ChartGroups.Group0.HiLoData.FillTransparent = False

            Dim loPositiveSeries As ChartDataSeries = aoChart.ChartGroups.Group0.ChartData.SeriesList.AddNewSeries
            loPositiveSeries.LegendEntry = False

            loPositiveSeries.LineStyle.Color = Color.IndianRed
            loPositiveSeries.SymbolStyle.Color = Color.SandyBrown
            ' The five arrays come from lists filled together in one loop, so they have the same
            ' length and matching positions.
            loPositiveSeries.X.CopyDataIn(loList.ToArray)  'distance or milepost
            loPositiveSeries.Y.CopyDataIn(loOpenList.ToArray)      'open
            loPositiveSeries.Y1.CopyDataIn(loHighList.ToArray)     'high
            loPositiveSeries.Y2.CopyDataIn(loLowList.ToArray)      'low
            loPositiveSeries.Y3.CopyDataIn(loCloseList.ToArray)   'close

            ' Fresh lists ensure the negative series gets none of the positive joints.
            loList = New List(Of Double)
            loOpenList = New List(Of Double)
            loHighList = New List(Of Double)
            loLowList = New List(Of Double)
            loCloseList = New List(Of Double)

            For Each loJoint As AfmJoint In loSegment.Joints

                ' For a negative joint, open and high are zero and low and close equal the
                ' faulting. For example, -1.8 gives open 0, high 0, low -1.8, close -1.8, which
                ' draws a body from 0 down to -1.8.
                If loJoint.Faulting.GetValue < 0 Then
                    If lbUsingMileposts Then
                        loList.Add(loDataFile.GetMilepost(loJoint.LocationIndex.GetValue))
                    Else
                        loList.Add(loDataFile.GetDistance(loJoint.LocationIndex.GetValue, loUnit))
                    End If

                    loOpenList.Add(0)
                    loHighList.Add(0)
                    loLowList.Add(loJoint.Faulting.GetValue(loSelectionUnits))
                    loCloseList.Add(loJoint.Faulting.GetValue(loSelectionUnits))
                End If

            Next

            Dim loNegativeSeries As ChartDataSeries = aoChart.ChartGroups.Group0.ChartData.SeriesList.AddNewSeries
            loNegativeSeries.LegendEntry = False

            loNegativeSeries.LineStyle.Color = Color.IndianRed
            loNegativeSeries.SymbolStyle.Color = Color.SandyBrown
            loNegativeSeries.X.CopyDataIn(loList.ToArray)  'distance or milepost
            loNegativeSeries.Y.CopyDataIn(loOpenList.ToArray)      'open
            loNegativeSeries.Y1.CopyDataIn(loHighList.ToArray)     'high
            loNegativeSeries.Y2.CopyDataIn(loLowList.ToArray)      'low
            loNegativeSeries.Y3.CopyDataIn(loCloseList.ToArray)   'close

            Utils.ShowEventMarkers(loAfmAnalysis.SelectedProfiles, aoChart)

            aoChart.ArrangeElements()
            aoChart.FormatAxisAnnotation(AxisIdEnum.X)
            aoChart.FormatAxisAnnotation(AxisIdEnum.Y)
            aoChart.ResumePainting()

        End Sub
#End Region

#Region "ChartJointFaulting2"
        ''' <summary>
        ''' Plots the elevation profile across one segment and puts a box on the profile at each
        ''' joint, sized by the size of the faulting. The selection and segment keys are used
        ''' directly as indexers, with no existence check.
        ''' </summary>
        Public Shared Sub ChartJointFaulting2(ByVal aoChart As LORDATIX.UI.Win.ChartEx, ByVal asSelectionKey As String, _
            ByVal asSegmentKey As String, ByVal abPrinting As Boolean)

            Dim loTemplate As ChartTemplate = Utils.GetChartTemplate(abPrinting)
            Dim loAfmAnalysis As Common.Analyses.AFM.Analysis = CType(Common.Workspace.Project.Analyses(eAnalysisType.AutomatedFaulting), Common.Analyses.AFM.Analysis)
            Dim loSelection As Common.ExpandedSelection = loAfmAnalysis.ActualSelections(asSelectionKey).Expand(loAfmAnalysis.FilesReadOnly)
            Dim lbUsingMileposts As Boolean = Common.Workspace.Project.UsingMileposts.GetValue
            Dim loElevationUnit As eUnit = Common.Workspace.Project.ElevationUnit
            Dim loSeries As ChartDataSeries
            Dim lfElevations() As Single
            Dim loSegment As Common.Analyses.AFM.Segment
            Dim lnFaultValue As Single

            aoChart.SuspendPainting()

            aoChart.Initialize(True, loTemplate)

            aoChart.ChartArea.AxisX.Text = Common.Workspace.Project.LocationText
            aoChart.ChartArea.AxisY.Text = Strings.Elevation & UnitConversion.Units(loElevationUnit).ToString(UnitFormat.ShortNameSpaceAndParantheses)
            aoChart.Legend.Visible = True

            ' The segment fixes the index range used for both the elevation line and the joints.
            loSegment = loAfmAnalysis.Segments(asSelectionKey)(asSegmentKey)

            aoChart.ChartGroups.Group0.ChartType = Chart2DTypeEnum.XYPlot

            'Here we add a series for the elevation data.
            loSeries = New ChartDataSeries
            loSeries.Label = loSelection.Title
            loSeries.LineStyle.Color = Color.Black
            loSeries.LineStyle.Pattern = LinePatternEnum.Solid
            loSeries.LineStyle.Thickness = 1
            ' EveryNth with a filter of 1 plots every sample of the elevation line.
            loSeries.PlotFilterMethod = PlotFilterMethodEnum.EveryNth
            loSeries.PlotFilter = 1
            loSeries.SymbolStyle.Shape = SymbolShapeEnum.None
            ' X locations and Y elevations are both taken over the segment's start-to-stop index
            ' range, so the two arrays line up point for point.
            Utils.AddLocationsToChart(loSelection.File, loSegment.StartIndex.GetValue, loSegment.StopIndex.GetValue, loSeries)
            lfElevations = loSelection.File.GetElevationArray(loSelection.Profile.Key, loSegment.StartIndex.GetValue, loSegment.StopIndex.GetValue, loElevationUnit)
            loSeries.Y.CopyDataIn(lfElevations)
            aoChart.ChartGroups.Group0.ChartData.SeriesList.Add(loSeries)


            Dim lnLocation As Double
            Dim loDistanceUnit As eUnit = Common.Workspace.Project.DistanceUnit
            Dim loDataPoint As ZaldaTix.Common.Analyses.AFM.AfmJoint
            ' Each joint becomes its own one-point series, because each needs its own symbol size.
            For Each loDataPoint In loAfmAnalysis.Segments(asSelectionKey)(asSegmentKey).Joints
                If lbUsingMileposts Then
                    lnLocation = loSelection.File.GetMilepost(loDataPoint.LocationIndex.GetValue)
                Else
                    lnLocation = loSelection.File.GetDistance(loDataPoint.LocationIndex.GetValue, loDistanceUnit)
                End If

                ' The absolute faulting in inches is scaled by 5 / 0.1, which is 50 size units per
                ' inch. For example, 0.1 in gives 5, 0.3 in gives 15, and 0.6 in gives 30, which
                ' is then capped at 25.
                lnFaultValue = Math.Abs(loDataPoint.Faulting.GetValue(LORDATIX.Units.eUnit.Inches)) * 5 / 0.1F '0.1  is based on normal rutting between .05 and .25 in
                If lnFaultValue > 25 Then lnFaultValue = 25

                'Here we add the fault data.  This is plotted only as the faulting
                loSeries = aoChart.ChartGroups.Group0.ChartData.SeriesList.AddNewSeries()
                loSeries.LegendEntry = False

                loSeries.LineStyle.Pattern = LinePatternEnum.None
                ' CInt rounds to the nearest whole number, with halves going to the even number,
                ' so 0.05 in gives 2.5, which becomes 2.
                loSeries.SymbolStyle.Size = CInt(lnFaultValue)
                loSeries.SymbolStyle.Shape = SymbolShapeEnum.Box   ' square
                loSeries.SymbolStyle.Color = Color.FromArgb(200, Color.Orange)
                loSeries.SymbolStyle.OutlineColor = Color.Chocolate
                loSeries.PointData.Length = 1
                loSeries.X.Add(lnLocation)
                ' The box is placed at the profile's elevation at the joint index, so it sits on
                ' the elevation line.
                loSeries.Y.Add(loSelection.Profile.FindElevation(loDataPoint.LocationIndex.GetValue, loElevationUnit))

            Next ' dpoint

            'Here we add the fault data.  This is plotted only as the faulting
            loSeries = aoChart.ChartGroups.Group0.ChartData.SeriesList.AddNewSeries()
            ' This series gets no points. It only carries the label and symbol style, so the
            ' legend shows one Faulting entry in place of the per-joint series, which are kept out
            ' of the legend.
            loSeries.LineStyle.Pattern = LinePatternEnum.None
            loSeries.Label = Strings.Faulting
            loSeries.SymbolStyle.Shape = SymbolShapeEnum.Box   ' square
            loSeries.SymbolStyle.Color = Color.FromArgb(150, Color.SandyBrown)
            loSeries.SymbolStyle.OutlineColor = Color.Chocolate

            ' Event markers are added after all data series, over the profile and the joint boxes.
            Utils.ShowEventMarkers(loAfmAnalysis.SelectedProfiles, aoChart)

            ' Elements are arranged and the axis annotations formatted before painting resumes, so
            ' the first repaint shows the final layout.
            aoChart.ArrangeElements()

            aoChart.FormatAxisAnnotation(AxisIdEnum.X)
            aoChart.FormatAxisAnnotation(AxisIdEnum.Y)

            aoChart.ResumePainting()

        End Sub
#End Region

    End Class
End Namespace
