' Draws the AFM analysis charts on a ChartEx control: a segment's elevation profile with joint and
' crack markers, joint spacing against a nominal line for a whole selection or for one segment,
' accumulated and maximum faulting per segment, and per-joint faulting shown either as candles or
' as sized boxes on the profile. Each routine follows the same order: take a template for screen
' or print, suspend painting, initialize the chart, set axis titles and chart type, add series,
' call ShowEventMarkers when there is data, then resume painting. Data comes from the current
' project's AFM analysis. A selection key expands to a profile file, and a segment key picks a
' segment with its joints. Most routines place X values on the project's milepost or distance
' basis, so marker series line up with the profile line.
Imports LORDATIX
Imports ZaldaTix.Win.Analyses.AFM.Utils
Imports ZaldaTix.Common

Namespace AFM

''' <summary>
''' Groups the AFM chart routines as shared methods. The class has no fields, so nothing carries
''' over between calls, and each routine reads the project's AFM analysis afresh.
''' </summary>
Public NotInheritable Class Charts

    ''' <summary>
    ''' Private and empty so the class cannot be created from outside; callers use the shared
    ''' methods directly.
    ''' </summary>
    Private Sub New()

    End Sub

    ''' <summary>
    ''' Draws one segment's elevation profile and overlays joints and cracks as separate marker
    ''' series. With an empty segment key, the chart is only initialized and titled, and painting
    ''' resumes with no series. abPrinting only chooses the chart template.
    ''' </summary>
    Public Shared Sub DrawJointAndCrackLocationsChart(aoChart As LORDATIX.UI.Win.ChartEx, asSelectionKey As String, asSegmentKey As String, abPrinting As Boolean)
        ' Each flag is set on the first matching joint, so a marker series is added only when it
        ' would have points and the legend gets no empty entry.
        Dim lsRoadSeverityA As Boolean
        Dim lsRoadSeverityB As Boolean
        Dim leSelectionUnit As LORDATIX.eUnit
        Dim loSeries As C1.Win.C1Chart.ChartDataSeries
        Dim laElevations() As Single
        Dim loAFMSegment As Common.Analyses.AFM.Segment
        Dim loChartTemplate As LORDATIX.UI.Win.ChartTemplate = GetChartTemplate(abPrinting)
        Dim loAnalysis As Common.Analyses.AFM.Analysis = Common.Application.Project.Analyses(Common.AnalysisType.eAnalysisType.AFM)

        ' Elevations are both read and labelled in the project's elevation unit, so the Y title
        ' and the data agree.
        leSelectionUnit = Common.Application.Project.ElevationUnit

        ' Painting stays suspended while series are built. The method has no early return, so the
        ' empty-segment case also reaches the ResumePainting at the end.
        aoChart.SuspendPainting()
        aoChart.Initialize(True, loChartTemplate)

        aoChart.ChartGroups.Group0.ChartType = C1.Win.C1Chart.Chart2DTypeEnum.XYPlot
        aoChart.ChartArea.AxisX.Text = Common.Application.Project.LocationText
        aoChart.ChartArea.AxisY.Text = Languages.My.Resources.Strings.Elevation & UnitConversion.Unit(leSelectionUnit).ToString(LORDATIX.eUnitFormat.eHMS)

        aoChart.Legend.Visible = True

        Dim loSelection As ExpandedSelection
        Dim liMiddleIndex As Integer
        Dim loDistances As List(Of Double)
        Dim loElevations As List(Of Double)
        Dim leDistanceUnit As LORDATIX.eUnit

        If asSegmentKey.Length > 0 Then
            ' The expanded selection supplies the file, profile and title used below. The segment
            ' supplies the sample index range that bounds the profile line.
            loSelection = loAnalysis.ActualSelections(asSelectionKey).Expand(loAnalysis.FilesReadOnly)
            loAFMSegment = loAnalysis.Segments(asSelectionKey).Item(asSegmentKey)
            ' The profile series is built detached and added only after its X and Y arrays are
            ' filled, which makes it the first series in the group.
            loSeries = New C1.Win.C1Chart.ChartDataSeries
            With loSeries
                .Display = C1.Win.C1Chart.SeriesDisplayEnum.ExcludeHoles
                .Label = loSelection.Title
                .LineStyle.Color = Color.Black
                .LineStyle.Pattern = C1.Win.C1Chart.LinePatternEnum.Solid
                .LineStyle.Thickness = 1
                .PlotFilterMethod = C1.Win.C1Chart.PlotFilterMethodEnum.XInterval
                .PlotFilter = 1
                .SymbolStyle.Shape = C1.Win.C1Chart.SymbolShapeEnum.None
            End With

            ' X values come from SetSeriesXGeoData over the same start and stop indices used for
            ' the elevations, so both arrays cover the same samples.
            SetSeriesXGeoData(loSelection.File, loAFMSegment.StartIndex.GetValue, loAFMSegment.StopIndex.GetValue, loSeries)

            laElevations = loSelection.File.GetElevationArray(loSelection.Profile.Key, loAFMSegment.StartIndex.GetValue, loAFMSegment.StopIndex.GetValue, leSelectionUnit)

            loSeries.Y.CopyDataIn(laElevations)

            aoChart.ChartGroups.Group0.ChartData.SeriesList.Add(loSeries)

            ' These two lists are shared by the joint pass and the crack pass, and they are
            ' cleared between the passes.
            loDistances = New List(Of Double)
            loElevations = New List(Of Double)
            leDistanceUnit = Common.Application.Project.DistanceUnit
            Dim leLocationUnit As LORDATIX.eUnit
            Dim lrPosStart As Double

            ' With mileposts, a marker's X is the file's start milepost plus the joint location in
            ' the milepost unit. Otherwise lrPosStart keeps its default of zero and the location
            ' is in the distance unit. For example, a start milepost of 12.0 and a joint at 0.35
            ' give X = 12.35.
            If Common.Application.Project.UsingMileposts.GetValue Then
                leLocationUnit = CType(loSelection.File.Mileposts, LORDATIX.Properties.IPropertyNumeric).Unit.ID
                lrPosStart = loSelection.File.StartMilepost.GetValue(leLocationUnit)
            Else
                leLocationUnit = leDistanceUnit
            End If

            ' First pass takes only enabled joints noted as Joint or DoweledJoint. Cracks are left
            ' for the second pass, and other note types are skipped entirely.
            For Each loJoint As Common.Analyses.AFM.Joint In loAFMSegment.Joints
                If loJoint.Enabled.GetValue Then
                    If loJoint.JointNote.GetValue = Common.Analyses.AFM.JointNoteType.eJointNote.Joint OrElse loJoint.JointNote.GetValue = Common.Analyses.AFM.JointNoteType.eJointNote.DoweledJoint Then
                        If Not lsRoadSeverityA Then
                            lsRoadSeverityA = True
                        End If
                        loDistances.Add(lrPosStart + loJoint.Location.GetValue(leLocationUnit))
                        ' A joint location usually falls between samples, so the marker takes the
                        ' elevation of the nearest sample and sits on the profile line. The lookup
                        ' uses the project distance unit, while the X list uses the same milepost
                        ' or distance basis as the profile line.
                        liMiddleIndex = loSelection.File.Distance.FindNearestIndex(loJoint.Location.GetValue(leDistanceUnit))
                        loElevations.Add(loSelection.Profile.Elevation.GetValue(liMiddleIndex, leSelectionUnit))
                    End If
                End If
            Next loJoint
            If lsRoadSeverityA Then
                ' AddNewSeries places the series straight into the list, so no separate Add call
                ' is needed, unlike the detached profile series.
                loSeries = aoChart.ChartGroups.Group0.ChartData.SeriesList.AddNewSeries
                loSeries.Display = C1.Win.C1Chart.SeriesDisplayEnum.ExcludeHoles
                loSeries.LegendEntry = True
                loSeries.Label = Languages.My.Resources.Strings.Joints
                loSeries.LineStyle.Pattern = C1.Win.C1Chart.LinePatternEnum.None
                loSeries.SymbolStyle.OutlineColor = Color.ForestGreen
                loSeries.SymbolStyle.OutlineWidth = 1
                loSeries.SymbolStyle.Color = Color.FromArgb(150, Color.Lime)
                loSeries.SymbolStyle.Shape = C1.Win.C1Chart.SymbolShapeEnum.Box
                loSeries.SymbolStyle.Size = 7
                loSeries.X.CopyDataIn(loDistances.ToArray)
                loSeries.Y.CopyDataIn(loElevations.ToArray)
            End If

            ' ToArray gave the joint series its own arrays, so the lists can be cleared and
            ' refilled for cracks without changing those points.
            loDistances.Clear()
            loElevations.Clear()

            ' Second pass over the same joints collects enabled ones noted as Crack or
            ' PrimaryDoweledJointCrack. A record's note type puts it in at most one of the two
            ' series.
            For Each loJoint As Common.Analyses.AFM.Joint In loAFMSegment.Joints
                If loJoint.Enabled.GetValue Then
                    If loJoint.JointNote.GetValue = Common.Analyses.AFM.JointNoteType.eJointNote.Crack OrElse loJoint.JointNote.GetValue = Common.Analyses.AFM.JointNoteType.eJointNote.PrimaryDoweledJointCrack Then
                        If Not lsRoadSeverityB Then
                            lsRoadSeverityB = True
                        End If
                        loDistances.Add(lrPosStart + loJoint.Location.GetValue(leLocationUnit))
                        liMiddleIndex = loSelection.File.Distance.FindNearestIndex(loJoint.Location.GetValue(leDistanceUnit))
                        loElevations.Add(loSelection.Profile.Elevation.GetValue(liMiddleIndex, leSelectionUnit))
                    End If
                End If
            Next loJoint
            ' Star symbols in orange keep cracks distinct from the joint boxes on the same profile
            ' line.
            If lsRoadSeverityB Then
                loSeries = aoChart.ChartGroups.Group0.ChartData.SeriesList.AddNewSeries
                loSeries.Display = C1.Win.C1Chart.SeriesDisplayEnum.ExcludeHoles
                loSeries.LegendEntry = True
                loSeries.Label = Languages.My.Resources.Strings.Cracks
                loSeries.LineStyle.Pattern = C1.Win.C1Chart.LinePatternEnum.None
                loSeries.SymbolStyle.Color = Color.FromArgb(200, Color.Orange)
                loSeries.SymbolStyle.OutlineColor = Color.Chocolate
                loSeries.SymbolStyle.OutlineWidth = 1
                loSeries.SymbolStyle.Shape = C1.Win.C1Chart.SymbolShapeEnum.Star
                loSeries.SymbolStyle.Size = 8
                loSeries.X.CopyDataIn(loDistances.ToArray)
                loSeries.Y.CopyDataIn(loElevations.ToArray)
            End If

            ShowEventMarkers(loAnalysis.SelectedProfiles, aoChart)

            ' The image update and the formatting of both axes happen only inside this branch, so
            ' they run only when a segment was actually drawn.
            aoChart.UpdateImage()
            aoChart.FormatAxisAnnotation(C1.Win.C1Chart.AxisIdEnum.X)
            aoChart.FormatAxisAnnotation(C1.Win.C1Chart.AxisIdEnum.Y)
        End If

        aoChart.ResumePainting()
    End Sub

    ''' <summary>
    ''' For a whole selection, plots one point per segment holding that segment's maximum joint
    ''' spacing, against a flat line at the nominal spacing. Segments with no joints produce no
    ''' point.
    ''' </summary>
    Public Shared Sub DrawJointSpacingForProfile(aoChart As LORDATIX.UI.Win.ChartEx, asSelectionKey As String, abPrinting As Boolean)
        Dim loSeries As C1.Win.C1Chart.ChartDataSeries
        Dim loChartTemplate As LORDATIX.UI.Win.ChartTemplate = GetChartTemplate(abPrinting)
        Dim loAnalysis As Common.Analyses.AFM.Analysis = Common.Application.Project.Analyses(Common.AnalysisType.eAnalysisType.AFM)

        aoChart.SuspendPainting()
        aoChart.Initialize(True, loChartTemplate)

        aoChart.ChartArea.AxisX.Text = Common.Application.Project.LocationText
        ' The Y title and the per-segment maxima are both expressed in the unit of the analysis
        ' JointSpacing property, so they share one scale.
        aoChart.ChartArea.AxisY.Text = Languages.My.Resources.Strings.MaxJointSpacing & CType(loAnalysis.JointSpacing, LORDATIX.Properties.IPropertyNumeric).Unit.ToString(LORDATIX.eUnitFormat.eHMS)
        aoChart.ChartArea.AxisY.Min = 0

        Dim loSelection As ExpandedSelection = loAnalysis.ActualSelections(asSelectionKey).Expand(loAnalysis.FilesReadOnly)
        Dim lrLocation As Double
        Dim loSegments As New List(Of Double)
        Dim loSpacings As New List(Of Single)

        aoChart.Legend.Visible = True

        ' The nominal line is a two-point series at the nominal spacing, and its label also shows
        ' the value with its unit abbreviation.
        loSeries = aoChart.ChartGroups.Group0.ChartData.SeriesList.AddNewSeries
        loSeries.Display = C1.Win.C1Chart.SeriesDisplayEnum.ExcludeHoles
        loSeries.Label = Languages.My.Resources.Strings.NominalJointSpacing & " = " & loAnalysis.JointSpacing.ToString & " " & CType(loAnalysis.JointSpacing, LORDATIX.Properties.IPropertyNumeric).Unit.ToString(LORDATIX.eUnitFormat.eAbbreviation) & ""
        loSeries.LineStyle.Color = Color.Green
        loSeries.SymbolStyle.Shape = C1.Win.C1Chart.SymbolShapeEnum.None
        loSeries.LineStyle.Thickness = 2
        loSeries.PointData.Length = 2
        ' The ends come from the section's start and stop indices, so the nominal line spans the
        ' whole selection rather than one segment.
        loSeries.X.Item(0) = GetLocationValue(loSelection.File, loSelection.Section.StartIndex)
        loSeries.Y.Item(0) = loAnalysis.JointSpacing.GetValue
        loSeries.X.Item(1) = GetLocationValue(loSelection.File, loSelection.Section.StopIndex)
        loSeries.Y.Item(1) = loAnalysis.JointSpacing.GetValue

        For Each loSegment As Common.Analyses.AFM.Segment In loAnalysis.Segments(asSelectionKey)

            If loSegment.Joints.Count > 0 Then
                ' X is GetLocationValue of the average of the segment's start and stop indices.
                ' For example, indices 100 and 300 place the point at index 200.
                lrLocation = GetLocationValue(loSelection.File, LORDATIX.Math.Average(loSegment.StartIndex.GetValue, loSegment.StopIndex.GetValue))
                loSegments.Add(lrLocation)
                loSpacings.Add(loSegment.MaxJointSpacing.GetValue(CType(loAnalysis.JointSpacing, LORDATIX.Properties.IPropertyNumeric).Unit.ID))
            End If
        Next loSegment

        ' The measured points are kept out of the legend, which then lists only the nominal line.
        loSeries = aoChart.ChartGroups.Group0.ChartData.SeriesList.AddNewSeries
        loSeries.Display = C1.Win.C1Chart.SeriesDisplayEnum.ExcludeHoles
        loSeries.Label = Languages.My.Resources.Strings.JointSpacing
        loSeries.LegendEntry = False
        loSeries.LineStyle.Pattern = C1.Win.C1Chart.LinePatternEnum.None
        loSeries.SymbolStyle.OutlineColor = Color.DarkBlue
        loSeries.SymbolStyle.OutlineWidth = 1
        loSeries.SymbolStyle.Color = Color.LightSkyBlue
        loSeries.SymbolStyle.Shape = C1.Win.C1Chart.SymbolShapeEnum.Box
        loSeries.SymbolStyle.Size = 8
        loSeries.X.CopyDataIn(loSegments.ToArray)
        loSeries.Y.CopyDataIn(loSpacings.ToArray)

        aoChart.FormatAxisAnnotation(C1.Win.C1Chart.AxisIdEnum.X)

        ' MaxY spans every series in the group, the nominal line included, so it exceeds the
        ' nominal value only when some segment's maximum does, and then the axis scales itself.
        ' Otherwise the top is fixed at nominal plus 10; a nominal of 15 gives an axis max of 25,
        ' which keeps the nominal line off the upper edge.
        If aoChart.ChartGroups.Group0.ChartData.MaxY > loAnalysis.JointSpacing.GetValue Then
            aoChart.ChartArea.AxisY.AutoMax = True
        Else
            aoChart.ChartArea.AxisY.Max = loAnalysis.JointSpacing.GetValue + 10
        End If

        ShowEventMarkers(loAnalysis.SelectedProfiles, aoChart)

        aoChart.UpdateImage()
        aoChart.ResumePainting()
    End Sub

    ''' <summary>
    ''' Plots each enabled joint of one segment noted as Joint or DoweledJoint, with its own spacing
    ''' as Y, against the nominal spacing line. An empty selection key leaves the chart initialized
    ''' with titles but no series.
    ''' </summary>
    Public Shared Sub DrawJointSpacingForSegment(aoChart As LORDATIX.UI.Win.ChartEx, asSelectionKey As String, asSegmentKey As String, abPrinting As Boolean)
        Dim lrLocations As New List(Of Double)
        Dim lrSpacings As New List(Of Double)
        Dim leUnit As LORDATIX.eUnit = Common.Application.Project.DistanceUnit
        Dim loChartTemplate As LORDATIX.UI.Win.ChartTemplate = GetChartTemplate(abPrinting)
        Dim loAnalysis As Common.Analyses.AFM.Analysis = Common.Application.Project.Analyses(Common.AnalysisType.eAnalysisType.AFM)

        aoChart.SuspendPainting()
        aoChart.Initialize(True, loChartTemplate)

        aoChart.ChartArea.AxisX.Text = Common.Application.Project.LocationText
        aoChart.ChartArea.AxisY.Min = 0
        aoChart.ChartArea.AxisY.Text = Languages.My.Resources.Strings.JointSpacing & CType(loAnalysis.JointSpacing, LORDATIX.Properties.IPropertyNumeric).Unit.ToString(LORDATIX.eUnitFormat.eHMS)

        If asSelectionKey.Length > 0 Then
            Dim loSelection As ExpandedSelection = loAnalysis.ActualSelections(asSelectionKey).Expand(loAnalysis.FilesReadOnly)
            Dim loFile As LORDATIX.Profiles.File = loSelection.File
            Dim loSeries As C1.Win.C1Chart.ChartDataSeries
            Dim loSegment As Common.Analyses.AFM.Segment = loAnalysis.Segments(asSelectionKey).Item(asSegmentKey)

            aoChart.Legend.Visible = True

            loSeries = aoChart.ChartGroups.Group0.ChartData.SeriesList.AddNewSeries
            loSeries.Display = C1.Win.C1Chart.SeriesDisplayEnum.ExcludeHoles
            loSeries.Label = Languages.My.Resources.Strings.NominalJointSpacing & " = " & loAnalysis.JointSpacing.ToString & " " & CType(loAnalysis.JointSpacing, LORDATIX.Properties.IPropertyNumeric).Unit.ToString(LORDATIX.eUnitFormat.eAbbreviation) & ""
            loSeries.LineStyle.Color = Color.Green
            loSeries.SymbolStyle.Shape = C1.Win.C1Chart.SymbolShapeEnum.None
            loSeries.LineStyle.Thickness = 2
            loSeries.PointData.Length = 2
            ' The nominal line runs only from the segment's start location to its stop location.
            loSeries.X.Item(0) = GetLocationValue(loFile, loSegment.StartIndex.GetValue)
            loSeries.Y.Item(0) = loAnalysis.JointSpacing.GetValue
            loSeries.X.Item(1) = GetLocationValue(loFile, loSegment.StopIndex.GetValue)
            loSeries.Y.Item(1) = loAnalysis.JointSpacing.GetValue

            loSeries = aoChart.ChartGroups.Group0.ChartData.SeriesList.AddNewSeries
            loSeries.Display = C1.Win.C1Chart.SeriesDisplayEnum.ExcludeHoles
            loSeries.LegendEntry = False
            loSeries.LineStyle.Pattern = C1.Win.C1Chart.LinePatternEnum.None
            loSeries.SymbolStyle.OutlineColor = Color.DarkBlue
            loSeries.SymbolStyle.OutlineWidth = 1
            loSeries.SymbolStyle.Color = Color.LightSkyBlue
            loSeries.SymbolStyle.Shape = C1.Win.C1Chart.SymbolShapeEnum.Box
            loSeries.SymbolStyle.Size = 8

            ' X here is the joint location in the project distance unit, read directly without
            ' adding a start milepost.
            For Each loJoint As Common.Analyses.AFM.Joint In loSegment.Joints
                If loJoint.Enabled.GetValue Then
                    If loJoint.JointNote.GetValue = Common.Analyses.AFM.JointNoteType.eJointNote.Joint OrElse loJoint.JointNote.GetValue = Common.Analyses.AFM.JointNoteType.eJointNote.DoweledJoint Then
                        lrLocations.Add(loJoint.Location.GetValue(leUnit))
                        lrSpacings.Add(loJoint.Spacing.GetValue())
                    End If
                End If
            Next loJoint

            loSeries.X.CopyDataIn(lrLocations.ToArray)
            loSeries.Y.CopyDataIn(lrSpacings.ToArray)

            aoChart.FormatAxisAnnotation(C1.Win.C1Chart.AxisIdEnum.X)

            ' Same axis rule as the profile spacing chart: the axis scales itself when some
            ' spacing exceeds nominal, else its top is nominal plus 10.
            If aoChart.ChartGroups.Group0.ChartData.MaxY > loAnalysis.JointSpacing.GetValue Then
                aoChart.ChartArea.AxisY.AutoMax = True
            Else
                aoChart.ChartArea.AxisY.Max = loAnalysis.JointSpacing.GetValue + 10
            End If

            ShowEventMarkers(loAnalysis.SelectedProfiles, aoChart)

        End If

        ' Reached in both branches, so the SuspendPainting above is matched either way.
        aoChart.ResumePainting()
    End Sub

    ''' <summary>
    ''' Draws accumulated faulting as an area chart of flat steps. Each segment adds its own
    ''' two-point series at its start and stop locations, both at the segment's accumulated value,
    ''' so every segment forms a separate step.
    ''' </summary>
    Public Shared Sub ChartProfileAccumulatedFaulting(aoChart As LORDATIX.UI.Win.ChartEx, asSelectionKey As String, abPrinting As Boolean)
        Dim leFaultingUnit As LORDATIX.eUnit
        Dim loChartTemplate As LORDATIX.UI.Win.ChartTemplate = GetChartTemplate(abPrinting)
        Dim loAnalysis As Common.Analyses.AFM.Analysis = Common.Application.Project.Analyses(Common.AnalysisType.eAnalysisType.AFM)

        ' The metric option picks millimetres or inches for the axis title.
        If Common.Application.Options.UseMetric Then
            leFaultingUnit = eUnit.eMillimeter
        Else
            leFaultingUnit = eUnit.eInch
        End If

        aoChart.SuspendPainting()
        aoChart.Initialize(True, loChartTemplate)
        aoChart.Legend.Visible = False

        aoChart.ChartArea.AxisX.Text = Common.Application.Project.LocationText
        aoChart.ChartArea.AxisX.GridMajor.Visible = False
        ' Y starts at zero with an automatic top, and vertical grid lines are hidden so the steps
        ' read cleanly.
        aoChart.ChartArea.AxisY.Min = 0
        aoChart.ChartArea.AxisY.AutoMax = True
        aoChart.ChartArea.AxisY.Text = Languages.My.Resources.Strings.AccumulatedFaulting & UnitConversion.Unit(leFaultingUnit).ToString(LORDATIX.eUnitFormat.eHMS)

        aoChart.ChartGroups.Group0.ChartType = C1.Win.C1Chart.Chart2DTypeEnum.Area

        Dim loSelection As ExpandedSelection = loAnalysis.ActualSelections(asSelectionKey).Expand(loAnalysis.FilesReadOnly)
        Dim loFile As LORDATIX.Profiles.File = loSelection.File
        Dim loSeries As C1.Win.C1Chart.ChartDataSeries

        ' For example, a segment spanning locations 1.20 to 1.45 with accumulated faulting 0.8
        ' becomes the points (1.20, 0.8) and (1.45, 0.8).
        For Each loSegment As Common.Analyses.AFM.Segment In loAnalysis.Segments(asSelectionKey)
            loSeries = aoChart.ChartGroups.Group0.ChartData.SeriesList.AddNewSeries
            loSeries.Display = C1.Win.C1Chart.SeriesDisplayEnum.ExcludeHoles
            loSeries.LegendEntry = False
            loSeries.LineStyle.Color = Color.SandyBrown
            loSeries.PointData.Length = 2
            loSeries.X(0) = GetLocationValue(loFile, loSegment.StartIndex.GetValue)
            loSeries.X(1) = GetLocationValue(loFile, loSegment.StopIndex.GetValue)
            loSeries.Y(0) = loSegment.AccumulatedFaulting.GetValue
            loSeries.Y(1) = loSegment.AccumulatedFaulting.GetValue
        Next loSegment

        ShowEventMarkers(loAnalysis.SelectedProfiles, aoChart)

        aoChart.UpdateImage()
        aoChart.FormatAxisAnnotation(C1.Win.C1Chart.AxisIdEnum.X)
        aoChart.FormatAxisAnnotation(C1.Win.C1Chart.AxisIdEnum.Y)
        aoChart.ResumePainting()
    End Sub

    ''' <summary>
    ''' Same layout as the accumulated faulting chart, but each segment's step height is its maximum
    ''' faulting.
    ''' </summary>
    Public Shared Sub ChartProfileMaxFaulting(aoChart As LORDATIX.UI.Win.ChartEx, asSelectionKey As String, abPrinting As Boolean)
        Dim leFaultingUnit As LORDATIX.eUnit
        Dim loChartTemplate As LORDATIX.UI.Win.ChartTemplate = GetChartTemplate(abPrinting)
        Dim loAnalysis As Common.Analyses.AFM.Analysis = Common.Application.Project.Analyses(Common.AnalysisType.eAnalysisType.AFM)

        If Common.Application.Options.UseMetric Then
            leFaultingUnit = eUnit.eMillimeter
        Else
            leFaultingUnit = eUnit.eInch
        End If

        aoChart.SuspendPainting()
        aoChart.Initialize(True, loChartTemplate)
        aoChart.Legend.Visible = False

        aoChart.ChartArea.AxisX.GridMajor.Visible = False
        aoChart.ChartArea.AxisX.Text = Common.Application.Project.LocationText
        aoChart.ChartArea.AxisY.Min = 0
        aoChart.ChartArea.AxisY.AutoMax = True
        aoChart.ChartArea.AxisY.Text = Languages.My.Resources.Strings.MaximumFaulting & UnitConversion.Unit(leFaultingUnit).ToString(LORDATIX.eUnitFormat.eHMS)

        aoChart.ChartGroups.Group0.ChartType = C1.Win.C1Chart.Chart2DTypeEnum.Area

        Dim loSelection As ExpandedSelection = loAnalysis.ActualSelections(asSelectionKey).Expand(loAnalysis.FilesReadOnly)
        Dim loFile As LORDATIX.Profiles.File = loSelection.File
        Dim loSeries As C1.Win.C1Chart.ChartDataSeries

        For Each loSegment As Common.Analyses.AFM.Segment In loAnalysis.Segments(asSelectionKey)
            loSeries = aoChart.ChartGroups.Group0.ChartData.SeriesList.AddNewSeries
            loSeries.Display = C1.Win.C1Chart.SeriesDisplayEnum.ExcludeHoles
            loSeries.LegendEntry = False
            loSeries.LineStyle.Color = Color.SandyBrown
            loSeries.PointData.Length = 2
            loSeries.X(0) = GetLocationValue(loFile, loSegment.StartIndex.GetValue)
            loSeries.X(1) = GetLocationValue(loFile, loSegment.StopIndex.GetValue)
            loSeries.Y(0) = loSegment.MaximumFaulting.GetValue
            loSeries.Y(1) = loSegment.MaximumFaulting.GetValue
        Next loSegment

        ShowEventMarkers(loAnalysis.SelectedProfiles, aoChart)

        aoChart.UpdateImage()
        aoChart.FormatAxisAnnotation(C1.Win.C1Chart.AxisIdEnum.X)
        aoChart.FormatAxisAnnotation(C1.Win.C1Chart.AxisIdEnum.Y)
        aoChart.ResumePainting()
    End Sub

    ''' <summary>
    ''' Draws each enabled joint's faulting in one segment as a candle from zero to the faulting
    ''' value. One series holds the positive values and one holds the negative values, and joints
    ''' with zero faulting appear in neither.
    ''' </summary>
    Public Shared Sub ChartJointFaulting(aoChart As LORDATIX.UI.Win.ChartEx, asSelectionKey As String, asSegmentKey As String, abPrinting As Boolean)
        Dim leFaultingUnit As LORDATIX.eUnit
        Dim loChartTemplate As LORDATIX.UI.Win.ChartTemplate = GetChartTemplate(abPrinting)
        Dim leDistanceUnit As LORDATIX.eUnit = Common.Application.Project.DistanceUnit
        Dim loAnalysis As Common.Analyses.AFM.Analysis = Common.Application.Project.Analyses(Common.AnalysisType.eAnalysisType.AFM)

        ' Here the chosen unit is applied both to the Y title and to every candle value.
        If Common.Application.Options.UseMetric Then
            leFaultingUnit = eUnit.eMillimeter
        Else
            leFaultingUnit = eUnit.eInch
        End If

        aoChart.SuspendPainting()
        aoChart.Initialize(True, loChartTemplate)
        aoChart.Legend.Visible = False

        aoChart.ChartArea.AxisX.Text = Common.Application.Project.LocationText
        aoChart.ChartArea.Inverted = False
        aoChart.ChartArea.AxisY.Text = Languages.My.Resources.Strings.Faulting & UnitConversion.Unit(leFaultingUnit).ToString(LORDATIX.eUnitFormat.eHMS)

        ' A candle series takes four Y arrays (Y, Y1, Y2, Y3) matched to X. Each list below gets
        ' exactly one entry per accepted joint, which keeps the five arrays aligned.
        aoChart.ChartGroups.Group0.ChartType = C1.Win.C1Chart.Chart2DTypeEnum.Candle

        Dim loLocations As New List(Of Double)
        Dim lrLowHighs As New List(Of Double)
        Dim lrLows As New List(Of Double)
        Dim lrHighs As New List(Of Double)
        Dim lrCloses As New List(Of Double)
        Dim lrLocation As Double
        ' Only the file is kept from the expanded selection, for the milepost start and unit; no
        ' profile line is drawn here.
        Dim loFile As LORDATIX.Profiles.File = loAnalysis.ActualSelections(asSelectionKey).Expand(loAnalysis.FilesReadOnly).File
        Dim loSeries As C1.Win.C1Chart.ChartDataSeries
        Dim leLocationUnit As LORDATIX.eUnit
        Dim lrPosStart As Double

        If Common.Application.Project.UsingMileposts.GetValue Then
            leLocationUnit = CType(loFile.Mileposts, LORDATIX.Properties.IPropertyNumeric).Unit.ID
            lrPosStart = loFile.StartMilepost.GetValue(leLocationUnit)
        Else
            leLocationUnit = leDistanceUnit
        End If

        ' In the positive pass, Y and Y3 hold the faulting value and Y1 and Y2 hold zero, so the
        ' candle spans from 0 up to the value. For example, 0.12 in of faulting gives Y=0.12,
        ' Y1=0, Y2=0 and Y3=0.12.
        For Each loJoint As Common.Analyses.AFM.Joint In loAnalysis.Segments(asSelectionKey).Item(asSegmentKey).Joints
            If loJoint.Enabled.GetValue() AndAlso
               loJoint.Faulting.GetValue() > 0 Then

                ' The sign test above reads faulting without a unit, which is enough to split by
                ' sign. The plotted value and location use the chosen units, with the milepost
                ' offset added when mileposts are in use.
                lrLocation = loJoint.Location.GetValue(leLocationUnit)

                loLocations.Add(lrPosStart + lrLocation)
                lrLows.Add(loJoint.Faulting.GetValue(leFaultingUnit))
                lrLowHighs.Add(0)
                lrHighs.Add(0)
                lrCloses.Add(loJoint.Faulting.GetValue(leFaultingUnit))

            End If
        Next loJoint

        ' Candle bodies are filled opaquely, so the span between zero and each faulting value is
        ' solid.
        aoChart.ChartGroups.Group0.HiLoData.FillTransparent = False

        ' Series 1 - Positive Jointing Faulting
        loSeries = aoChart.ChartGroups.Group0.ChartData.SeriesList.AddNewSeries
        loSeries.Display = C1.Win.C1Chart.SeriesDisplayEnum.ExcludeHoles
        loSeries.LegendEntry = False
        loSeries.LineStyle.Color = Color.IndianRed
        loSeries.SymbolStyle.Color = Color.SandyBrown
        loSeries.X.CopyDataIn(loLocations.ToArray)
        loSeries.Y.CopyDataIn(lrLows.ToArray)
        loSeries.Y1.CopyDataIn(lrLowHighs.ToArray)
        loSeries.Y2.CopyDataIn(lrHighs.ToArray)
        loSeries.Y3.CopyDataIn(lrCloses.ToArray)

        ' Series 2 - Negative Jointing Faulting
        loLocations = New List(Of Double)
        ' The negative series gets fresh lists, since the positive series already holds its own
        ' arrays made by ToArray.
        lrLows = New List(Of Double)
        lrLowHighs = New List(Of Double)
        lrHighs = New List(Of Double)
        lrCloses = New List(Of Double)

        If Common.Application.Project.UsingMileposts.GetValue Then
            leLocationUnit = CType(loFile.Mileposts, LORDATIX.Properties.IPropertyNumeric).Unit.ID
            lrPosStart = loFile.StartMilepost.GetValue(leLocationUnit)
        Else
            leLocationUnit = leDistanceUnit
        End If

        ' The negative pass mirrors the first: Y and Y3 are zero and Y1 and Y2 hold the negative
        ' faulting, so the candle spans from 0 downward. For example, -0.08 in gives Y=0,
        ' Y1=-0.08, Y2=-0.08 and Y3=0.
        For Each loJoint As Common.Analyses.AFM.Joint In loAnalysis.Segments(asSelectionKey).Item(asSegmentKey).Joints
            If loJoint.Enabled.GetValue() AndAlso
               loJoint.Faulting.GetValue() < 0 Then

                lrLocation = loJoint.Location.GetValue(leLocationUnit)

                loLocations.Add(lrPosStart + lrLocation)
                lrLows.Add(0)
                lrLowHighs.Add(loJoint.Faulting.GetValue(leFaultingUnit))
                lrHighs.Add(loJoint.Faulting.GetValue(leFaultingUnit))
                lrCloses.Add(0)

            End If
        Next loJoint

        ' Both series share the same colours, so positive and negative candles differ only in
        ' direction.
        loSeries = aoChart.ChartGroups.Group0.ChartData.SeriesList.AddNewSeries
        loSeries.Display = C1.Win.C1Chart.SeriesDisplayEnum.ExcludeHoles
        loSeries.LegendEntry = False
        loSeries.LineStyle.Color = Color.IndianRed
        loSeries.SymbolStyle.Color = Color.SandyBrown
        loSeries.X.CopyDataIn(loLocations.ToArray)
        loSeries.Y.CopyDataIn(lrLows.ToArray)
        loSeries.Y1.CopyDataIn(lrLowHighs.ToArray)
        loSeries.Y2.CopyDataIn(lrHighs.ToArray)
        loSeries.Y3.CopyDataIn(lrCloses.ToArray)

        ShowEventMarkers(loAnalysis.SelectedProfiles, aoChart)

        aoChart.UpdateImage()
        aoChart.FormatAxisAnnotation(C1.Win.C1Chart.AxisIdEnum.X)
        aoChart.FormatAxisAnnotation(C1.Win.C1Chart.AxisIdEnum.Y)
        aoChart.ResumePainting()
    End Sub

    ''' <summary>
    ''' Draws the segment's elevation profile and puts a box on it at each enabled joint, with the
    ''' box size set by the absolute faulting.
    ''' </summary>
    Public Shared Sub ChartJointFaulting2(aoChart As LORDATIX.UI.Win.ChartEx, asSelectionKey As String, asSegmentKey As String, abPrinting As Boolean)
        Dim leSelectionUnit As LORDATIX.eUnit
        Dim loSeries As C1.Win.C1Chart.ChartDataSeries
        Dim loChartTemplate As LORDATIX.UI.Win.ChartTemplate = GetChartTemplate(abPrinting)
        Dim loAnalysis As Common.Analyses.AFM.Analysis = Common.Application.Project.Analyses(Common.AnalysisType.eAnalysisType.AFM)
        Dim loSelection As ExpandedSelection
        Dim loSegment As Common.Analyses.AFM.Segment
        Dim liJointIndex As Integer
        Dim lrJointLocation As Double
        Dim lrFaulting As Single

        leSelectionUnit = Common.Application.Project.ElevationUnit

        aoChart.SuspendPainting()
        aoChart.Initialize(True, loChartTemplate)

        aoChart.ChartArea.AxisX.Text = Common.Application.Project.LocationText
        aoChart.ChartArea.AxisY.Text = Languages.My.Resources.Strings.Elevation & UnitConversion.Unit(leSelectionUnit).ToString(LORDATIX.eUnitFormat.eHMS)

        aoChart.Legend.Visible = True

        loSelection = loAnalysis.ActualSelections(asSelectionKey).Expand(loAnalysis.FilesReadOnly)
        loSegment = loAnalysis.Segments(asSelectionKey).Item(asSegmentKey)

        aoChart.ChartGroups.Group0.ChartType = C1.Win.C1Chart.Chart2DTypeEnum.XYPlot

        ' The profile series is built exactly as in the joint and crack locations chart and added
        ' once its data is filled.
        loSeries = New C1.Win.C1Chart.ChartDataSeries
        With loSeries
            .Display = C1.Win.C1Chart.SeriesDisplayEnum.ExcludeHoles
            .Label = loSelection.Title
            .LineStyle.Color = Color.Black
            .LineStyle.Pattern = C1.Win.C1Chart.LinePatternEnum.Solid
            .LineStyle.Thickness = 1
            .PlotFilterMethod = C1.Win.C1Chart.PlotFilterMethodEnum.XInterval
            .PlotFilter = 1
            .SymbolStyle.Shape = C1.Win.C1Chart.SymbolShapeEnum.None
        End With

        SetSeriesXGeoData(loSelection.File, loSegment.StartIndex.GetValue, loSegment.StopIndex.GetValue, loSeries)

        Dim laElevations() As Single

        laElevations = loSelection.File.GetElevationArray(loSelection.Profile.Key, loSegment.StartIndex.GetValue, loSegment.StopIndex.GetValue, leSelectionUnit)

        loSeries.Y.CopyDataIn(laElevations)

        aoChart.ChartGroups.Group0.ChartData.SeriesList.Add(loSeries)

        Dim leDistanceUnit As LORDATIX.eUnit = Common.Application.Project.DistanceUnit
        Dim leLocationUnit As LORDATIX.eUnit
        Dim lrPosStart As Double

        If Common.Application.Project.UsingMileposts.GetValue Then
            leLocationUnit = CType(loSelection.File.Mileposts, LORDATIX.Properties.IPropertyNumeric).Unit.ID
            lrPosStart = loSelection.File.StartMilepost.GetValue(leLocationUnit)
        Else
            leLocationUnit = leDistanceUnit
        End If

        ' Each enabled joint gets its own one-point series because symbol size is set per series.
        ' The nearest sample index supplies the elevation, so the box sits on the profile line.
        For Each loJoint As Common.Analyses.AFM.Joint In loSegment.Joints.Where(Function(aoJoint) aoJoint.Enabled.GetValue())
            liJointIndex = loSelection.File.Distance.FindNearestIndex(loJoint.Location.GetValue(leDistanceUnit))
            lrJointLocation = loJoint.Location.GetValue(leLocationUnit)
            ' Size is 50 per inch of absolute faulting (5 per 0.1 in), always read in inches, and
            ' capped at 25. For example, 0.2 in gives 10, 0.3 in gives 15, and 0.6 in would give
            ' 30 but is capped at 25. CInt rounds, so 0.005 in gives a size of 0.
            lrFaulting = System.Math.Abs(loJoint.Faulting.GetValue(LORDATIX.eUnit.eInch)) * 5.0F / 0.1F
            If lrFaulting > 25 Then lrFaulting = 25

            loSeries = aoChart.ChartGroups.Group0.ChartData.SeriesList.AddNewSeries
            loSeries.Display = C1.Win.C1Chart.SeriesDisplayEnum.ExcludeHoles
            loSeries.LegendEntry = False
            loSeries.LineStyle.Pattern = C1.Win.C1Chart.LinePatternEnum.None
            loSeries.SymbolStyle.Size = CInt(lrFaulting)
            loSeries.SymbolStyle.Shape = C1.Win.C1Chart.SymbolShapeEnum.Box
            loSeries.SymbolStyle.Color = Color.FromArgb(200, Color.Orange)
            loSeries.SymbolStyle.OutlineColor = Color.Chocolate
            loSeries.PointData.Length = 1
            loSeries.X.Add(lrPosStart + lrJointLocation)
            loSeries.Y.Add(loSelection.Profile.Elevation.GetValue(liJointIndex, leSelectionUnit))
        Next loJoint

        ' This series receives no points; it carries only the Faulting label and the box style,
        ' while the per-joint series stay out of the legend.
        loSeries = aoChart.ChartGroups.Group0.ChartData.SeriesList.AddNewSeries
        loSeries.Display = C1.Win.C1Chart.SeriesDisplayEnum.ExcludeHoles
        loSeries.LineStyle.Pattern = C1.Win.C1Chart.LinePatternEnum.None
        loSeries.Label = Languages.My.Resources.Strings.Faulting
        loSeries.SymbolStyle.Shape = C1.Win.C1Chart.SymbolShapeEnum.Box
        loSeries.SymbolStyle.Color = Color.FromArgb(150, Color.SandyBrown)
        loSeries.SymbolStyle.OutlineColor = Color.Chocolate

        ShowEventMarkers(loAnalysis.SelectedProfiles, aoChart)

        aoChart.UpdateImage()
        aoChart.FormatAxisAnnotation(C1.Win.C1Chart.AxisIdEnum.X)
        aoChart.FormatAxisAnnotation(C1.Win.C1Chart.AxisIdEnum.Y)

        aoChart.ResumePainting()
    End Sub

End Class

End Namespace
