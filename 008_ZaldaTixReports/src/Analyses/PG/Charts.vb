' Draws profilograph results onto a ChartEx, reading the analysis, the units and the location
' settings from the shared Workspace.Project. DrawChart plots the cropped trace of every selected
' profile and adds segment lines. DrawDefectiveChart plots one selection and adds blanking-band
' and defect overlays. In both, X values come from Utils.AddLocationsToChart over file indices
' (section start plus the result's distance start and stop indices), and Y values come from
' TraceCropped in the elevation unit. Each public method suspends painting, initializes the chart,
' fills it only when the analysis is analyzed, and then resumes painting.
Imports C1.Win.C1Chart
Imports ZaldaTix.Common
Imports ZaldaTix.Common.Workspace
Imports ZaldaTix.Common.Analyses.PG
Imports LORDATIX.UI.Win
Imports LORDATIX.Units
Imports ZaldaTix.Languages.Strings

Namespace Analyses.PG
Public NotInheritable Class Charts

    ''' <summary>
    ''' The private constructor means the class cannot be instantiated, so its shared methods are
    ''' its only use.
    ''' </summary>
    Private Sub New()
    End Sub

    ''' <summary>The standard way to draw the chart.</summary>
    ''' <param name="aoChart">The chart to draw on.</param>
    ''' <param name="abPrinting">True if the chart is being drawn for printing, false if for the display.</param>
    Public Shared Sub DrawChart(ByVal aoChart As ChartEx, ByVal abPrinting As Boolean)
        Dim lo_Chart_Template As ChartTemplate
        Dim lu_Elevation_Unit As eUnit
        Dim lo_Analysis As ZaldaTix.Common.Analyses.PG.Analysis
        Dim lo_Chart_Data As Common.ExpandedSelection
        Dim lo_Result As Result
        Dim lo_Series As ChartDataSeries
        Dim lar_TraceY() As Single

        ' The template differs between printing and display, and Initialize applies it below.
        lo_Chart_Template = Utils.GetChartTemplate(abPrinting)

        lo_Analysis = CType(Workspace.Project.Analyses(eAnalysisType.Profilograph), ZaldaTix.Common.Analyses.PG.Analysis)
        lu_Elevation_Unit = Workspace.Project.ElevationUnit

        ' Painting stays suspended until ResumePainting at the end, so the series added in between
        ' are not drawn one at a time.
        aoChart.SuspendPainting()
        aoChart.Initialize(True, lo_Chart_Template)
        ' When the analysis has not been analyzed, the chart is left initialized with the template
        ' and holds no series.
        If lo_Analysis.Analyzed Then
            aoChart.Legend.Visible = True
            aoChart.ChartArea.AxisX.Text = Workspace.Project.LocationText
            aoChart.ChartArea.AxisY.Text = ProfilographResponse & UnitConversion.Units(lu_Elevation_Unit).ToString(UnitFormat.ShortNameSpaceAndParantheses)

            ' One styled series is added per selected profile, in the order of SelectedProfiles,
            ' and each is labelled with its expanded title.
            For Each lo_Selection As SelectedProfile In lo_Analysis.SelectedProfiles
                lo_Chart_Data = lo_Selection.Expand(lo_Analysis.FilesReadOnly)

                ' Results are looked up by the selection's key, so each selection must have a
                ' result once the analysis is analyzed.
                lo_Result = lo_Analysis.Results(lo_Selection.Key)

                lo_Series = aoChart.AddSeriesWithStyle
                lo_Series.Label = lo_Chart_Data.Title

                'X values
                Utils.AddLocationsToChart(lo_Chart_Data.File, lo_Chart_Data.Section.StartIndex + lo_Result.DistanceStartIndex.GetValue, lo_Chart_Data.Section.StartIndex + lo_Result.DistanceStopIndex.GetValue, lo_Series)

                'Y values
                lar_TraceY = lo_Result.TraceCropped.GetValues(lu_Elevation_Unit)
                ' Y points pair with the X points by position. For example, section start 100 with
                ' distance indices 20 to 80 gives X from file indices 120 to 180, matched to the
                ' cropped trace values in order.
                lo_Series.Y.CopyDataIn(lar_TraceY)
            Next

            'Add event markers
            Utils.ShowEventMarkers(lo_Analysis.SelectedProfiles, aoChart)

            'Add segments
            DrawSegments(aoChart)
            ' Arrange and axis formatting run after every series, marker and segment has been
            ' added, so they see the final data.
            aoChart.ArrangeElements()
            aoChart.FormatAxisAnnotation(AxisIdEnum.X)
            aoChart.FormatAxisAnnotation(AxisIdEnum.Y)
        End If
        aoChart.ResumePainting()

    End Sub

    ''' <summary>
    ''' Draws a single selection of the given analysis as a DodgerBlue trace, then overlays black
    ''' blanking bands and red defect traces on it.
    ''' </summary>
    Public Shared Sub DrawDefectiveChart(ByVal aoChart As ChartEx, ByVal aAnalysis As ZaldaTix.Common.Analyses.PG.Analysis, ByVal aoSelection As Common.SelectedProfile, ByVal abPrinting As Boolean)
        Dim lu_Elevation_Unit As eUnit
        Dim lu_Distance_Unit As eUnit
        Dim lb_Using_Mileposts As Boolean

        ' The distance unit follows the milepost setting and is later used to convert defect X
        ' positions, so they match the locations on the trace.
        lb_Using_Mileposts = Workspace.Project.UsingMileposts.GetValue
        If lb_Using_Mileposts Then
            lu_Distance_Unit = Workspace.Project.MilepostUnit
        Else
            lu_Distance_Unit = Workspace.Project.DistanceUnit
        End If
        lu_Elevation_Unit = Workspace.Project.ElevationUnit

        aoChart.SuspendPainting()
        aoChart.Initialize(True, Utils.GetChartTemplate(abPrinting))
        If aAnalysis.Analyzed Then
            aoChart.Legend.Visible = True

            Dim lo_Chart_Data As ExpandedSelection = aoSelection.Expand(aAnalysis.FilesReadOnly)
            Dim lo_Result As Result = aAnalysis.Results(aoSelection.Key)

            aoChart.ChartArea.AxisX.Text = Workspace.Project.LocationText
            aoChart.ChartArea.AxisY.Text = ProfilographResponse & UnitConversion.Units(lu_Elevation_Unit).ToString(UnitFormat.ShortNameSpaceAndParantheses)

            Dim lo_Series As ChartDataSeries = aoChart.AddSeriesWithStyle
            lo_Series.LineStyle.Color = System.Drawing.Color.DodgerBlue
            lo_Series.Label = lo_Chart_Data.Title

            'X values
            Utils.AddLocationsToChart(lo_Chart_Data.File, lo_Chart_Data.Section.StartIndex + lo_Result.DistanceStartIndex.GetValue, lo_Chart_Data.Section.StartIndex + lo_Result.DistanceStopIndex.GetValue, lo_Series)
            ' The X values are read back so DrawDefects can reuse them. Index 0 of this array
            ' corresponds to the result's DistanceStartIndex.
            Dim lar_DistanceX() As Double = CType(lo_Series.X.CopyDataOut, Double())

            'Y values
            Dim lar_TraceY() As Single = lo_Result.TraceCropped.GetValues(lu_Elevation_Unit)
            lo_Series.Y.CopyDataIn(lar_TraceY)

            ' The band series are sized from this result's lot count, but DrawBlankingBands fills
            ' them from the basis selection's lot statistics.
            DrawBlankingBands(aoChart.ChartGroups.Group0.ChartData.SeriesList, lu_Elevation_Unit, lo_Result.LotStats.Count, aAnalysis, lb_Using_Mileposts)
            ' Defect series are added to Group0 after the trace, so they are drawn over it.
            DrawDefects(aoChart.ChartGroups.Group0.ChartData.SeriesList, lu_Distance_Unit, lu_Elevation_Unit, lo_Result, lar_DistanceX, lar_TraceY, aAnalysis, lo_Chart_Data)

            'Add event markers
            Utils.ShowEventMarkers(aAnalysis.SelectedProfiles, aoChart)
            aoChart.ArrangeElements()
            aoChart.FormatAxisAnnotation(AxisIdEnum.X)
            aoChart.FormatAxisAnnotation(AxisIdEnum.Y)
        End If
        aoChart.ResumePainting()
    End Sub

    ''' <summary>
    ''' Builds two black, legend-less series, lower and upper, each holding a start point and a stop
    ''' point per lot.
    ''' </summary>
    Private Shared Sub DrawBlankingBands(ByVal aSeriesCollection As ChartDataSeriesCollection, ByVal aUnitY As eUnit, ByVal aLotCount As Integer, ByVal aAnalysis As ZaldaTix.Common.Analyses.PG.Analysis, ByVal aUsingMileposts As Boolean)
        'add the lower bb series
        Dim lo_LowerBBSeries As ChartDataSeries = aSeriesCollection.AddNewSeries
        lo_LowerBBSeries.LegendEntry = False
        ' There are two points per lot. Points reserved for lots that are skipped below are never
        ' assigned.
        lo_LowerBBSeries.PointData.Length = 2 * aLotCount
        lo_LowerBBSeries.LineStyle.Color = System.Drawing.Color.Black
        lo_LowerBBSeries.LineStyle.Pattern = LinePatternEnum.Solid
        lo_LowerBBSeries.LineStyle.Thickness = 1
        lo_LowerBBSeries.SymbolStyle.Shape = SymbolShapeEnum.None

        'add upper bb series
        Dim lo_UpperBBSeries As ChartDataSeries = aSeriesCollection.AddNewSeries
        lo_UpperBBSeries.LegendEntry = False
        lo_UpperBBSeries.PointData.Length = 2 * aLotCount
        lo_UpperBBSeries.LineStyle.Color = System.Drawing.Color.Black
        lo_UpperBBSeries.LineStyle.Pattern = LinePatternEnum.Solid
        lo_UpperBBSeries.LineStyle.Thickness = 1
        lo_UpperBBSeries.SymbolStyle.Shape = SymbolShapeEnum.None

        'Add the data
        Dim li_PointSeriesIndex As Integer = 0
        ' Lot locations come from the basis selection's file, not from the selection passed to
        ' DrawDefectiveChart.
        Dim lo_Data As LORDATIX.Profiles.DataFile = aAnalysis.SelectedProfiles.BasisSelection.Expand(aAnalysis.FilesReadOnly).File
        Dim lao_LotStats As IList(Of LotStat) = aAnalysis.Results(aAnalysis.SelectedProfiles.BasisSelection.Key).LotStats
        Dim lo_LocationArrayX As LORDATIX.Properties.TGDoubleArray
        ' Locations are read from either the milepost array or the distance array, with no unit
        ' argument.
        If aUsingMileposts Then
            lo_LocationArrayX = lo_Data.Mileposts
        Else
            lo_LocationArrayX = lo_Data.Distance
        End If

        For Each loStat As LotStat In lao_LotStats.Where(Function(item) item.Valid)
            ' Lots with a start or stop index of 0 are skipped even when they are valid.
            If loStat.Valid AndAlso loStat.StartIndex > 0 AndAlso loStat.StopIndex > 0 Then
                Dim ldStartX As Double = lo_LocationArrayX.GetValue(loStat.StartIndex)
                Dim ldStopX As Double = lo_LocationArrayX.GetValue(loStat.StopIndex)

                ' The index grows by 2 from 0 and the length is even, so passing this check leaves
                ' room for both points. For example, 3 lots give length 6 and accept indices 0, 2
                ' and 4. Any further valid lots are dropped.
                If li_PointSeriesIndex < lo_LowerBBSeries.PointData.Length Then
                    lo_LowerBBSeries.X(li_PointSeriesIndex) = ldStartX
                    lo_LowerBBSeries.Y(li_PointSeriesIndex) = loStat.LowerBBStart.GetValue(aUnitY)

                    lo_UpperBBSeries.X(li_PointSeriesIndex) = ldStartX
                    lo_UpperBBSeries.Y(li_PointSeriesIndex) = loStat.UpperBBStart.GetValue(aUnitY)

                    'increment the counter
                    li_PointSeriesIndex += 1

                    lo_LowerBBSeries.X(li_PointSeriesIndex) = ldStopX
                    lo_LowerBBSeries.Y(li_PointSeriesIndex) = loStat.LowerBBStop.GetValue(aUnitY)

                    lo_UpperBBSeries.X(li_PointSeriesIndex) = ldStopX
                    lo_UpperBBSeries.Y(li_PointSeriesIndex) = loStat.UpperBBStop.GetValue(aUnitY)

                    'increment the counter
                    li_PointSeriesIndex += 1
                End If
            End If
        Next
    End Sub

    ''' <summary>
    ''' Adds one red series per defect that passes the scallop view filter. Each series runs from
    ''' the defect's start point, through its trace samples, to its stop point.
    ''' </summary>
    Private Shared Sub DrawDefects(ByVal aSeriesCollection As ChartDataSeriesCollection, ByVal aUnitX As eUnit, ByVal aUnitY As eUnit, ByVal aResult As Result, ByVal aArrayX() As Double, ByVal aArrayY() As Single, ByVal aAnalysis As ZaldaTix.Common.Analyses.PG.Analysis, ByVal aExpansion As ExpandedSelection)
        Dim lf_RelativeChartStart As Single
        ' The location of the section's first sample, in the X unit, is the base to which the
        ' defect's StartX and StopX offsets are applied.
        If Workspace.Project.UsingMileposts.GetValue Then
            lf_RelativeChartStart = CSng(aExpansion.File.Mileposts.GetValue(aExpansion.Section.StartIndex, aUnitX))
        Else
            lf_RelativeChartStart = CSng(aExpansion.File.Distance.GetValue(aExpansion.Section.StartIndex, aUnitX))
        End If
        ' Defect indices share the index space of DistanceStartIndex, so subtracting this value
        ' maps them into the cropped X and Y arrays.
        Dim li_Time0 As Integer = aResult.DistanceStartIndex.GetValue
        For Each loDefect As DefectStat In aResult.DefectStats
            ' A view of All shows every defect. Otherwise the view and the defect type are
            ' compared as integers.
            If aAnalysis.ScallopsView.GetValue = ScallopViewType.eScallopViewType.All OrElse CInt(aAnalysis.ScallopsView.GetValue) = CInt(loDefect.DefectType.GetValue) Then
                'add a series
                Dim lo_Series As ChartDataSeries = aSeriesCollection.AddNewSeries
                lo_Series.LegendEntry = False
                ' The series holds the start point, one point per trace index, and the stop point.
                ' For example, start 40 and stop 45 give 3 + 5 = 8 points: point 0 is the start,
                ' points 1 to 6 are indices 40 to 45, and point 7 is the stop.
                lo_Series.PointData.Length = 3 + loDefect.StopIndex.GetValue - loDefect.StartIndex.GetValue
                lo_Series.LineStyle.Color = System.Drawing.Color.Red
                lo_Series.LineStyle.Pattern = LinePatternEnum.Solid
                lo_Series.LineStyle.Thickness = 2
                lo_Series.SymbolStyle.Shape = SymbolShapeEnum.None

                'Start of defect
                If Workspace.Project.UsingMileposts.GetValue Then
                    ' With mileposts and a direction other than Forward, the offset is subtracted
                    ' from the chart start instead of added.
                    If aExpansion.File.ProfilerDirection = LORDATIX.Profiles.eDirectionOfTravel.Forward Then
                        lo_Series.X(0) = lf_RelativeChartStart + loDefect.StartX.GetValue(aUnitX)
                    Else
                        lo_Series.X(0) = lf_RelativeChartStart - loDefect.StartX.GetValue(aUnitX)
                    End If
                Else
                    lo_Series.X(0) = lf_RelativeChartStart + loDefect.StartX.GetValue(aUnitX)
                End If
                lo_Series.Y(0) = loDefect.StartY.GetValue(aUnitY)

                'trace of defect
                For li_Index As Integer = loDefect.StartIndex.GetValue To loDefect.StopIndex.GetValue
                    ' Point 0 is reserved for the start point, so trace samples begin at point 1.
                    Dim li_PointIndex As Integer = 1 + li_Index - loDefect.StartIndex.GetValue
                    If li_PointIndex < lo_Series.PointData.Length Then
                        ' The cropped arrays start at DistanceStartIndex, so index 45 with
                        ' li_Time0 20 reads element 25.
                        lo_Series.X(li_PointIndex) = aArrayX(li_Index - li_Time0)
                        lo_Series.Y(li_PointIndex) = aArrayY(li_Index - li_Time0)
                    End If
                Next

                'End of defect
                If Workspace.Project.UsingMileposts.GetValue Then
                    If aExpansion.File.ProfilerDirection = LORDATIX.Profiles.eDirectionOfTravel.Forward Then
                        ' The stop point uses the same direction rule as the start and fills the
                        ' last slot.
                        lo_Series.X(lo_Series.PointData.Length - 1) = lf_RelativeChartStart + loDefect.StopX.GetValue(aUnitX)
                    Else
                        lo_Series.X(lo_Series.PointData.Length - 1) = lf_RelativeChartStart - loDefect.StopX.GetValue(aUnitX)
                    End If
                Else
                    lo_Series.X(lo_Series.PointData.Length - 1) = lf_RelativeChartStart + loDefect.StopX.GetValue(aUnitX)
                End If
                lo_Series.Y(lo_Series.PointData.Length - 1) = loDefect.StopY.GetValue(aUnitY)
            End If
        Next
    End Sub

    ''' <summary>
    ''' Draws one vertical red line in Group1 at each cropped segment index of the basis selection.
    ''' </summary>
    Private Shared Sub DrawSegments(ByVal aoChart As ChartEx)
        'Shows the segments of the profile, that were used in the analyis, as vertical lines
        Dim lo_Analysis As ZaldaTix.Common.Analyses.PG.Analysis
        Dim lo_Expanded_Selection As ExpandedSelection
        Dim lo_Series As ChartDataSeries

        lo_Analysis = CType(Workspace.Project.Analyses(eAnalysisType.Profilograph), ZaldaTix.Common.Analyses.PG.Analysis)
        ' This suspend is nested inside DrawChart's own suspend and is paired with the resume at
        ' the end of this method.
        aoChart.SuspendPainting()
        ' Group1 is set to an XY plot, which keeps these lines in a separate group from the traces
        ' in Group0.
        aoChart.ChartGroups.Group1.ChartType = Chart2DTypeEnum.XYPlot

        lo_Expanded_Selection = lo_Analysis.SelectedProfiles.BasisSelection.Expand(lo_Analysis.FilesReadOnly)
        ' Segment indices are relative to the section start, so the section's StartIndex is added
        ' before the location lookup.
        For Each li_Index As Integer In lo_Analysis.CroppedSegmentIndexes
            lo_Series = aoChart.ChartGroups.Group1.ChartData.SeriesList.AddNewSeries
            lo_Series.LegendEntry = False
            lo_Series.PointData.Length = 2

            Dim li_Start As Integer = lo_Expanded_Selection.Section.StartIndex
            If Workspace.Project.UsingMileposts.GetValue Then
                lo_Series.X(0) = lo_Expanded_Selection.File.Mileposts.GetValue(li_Index + li_Start, Workspace.Project.MilepostUnit)
            Else
                lo_Series.X(0) = lo_Expanded_Selection.File.Distance.GetValue(li_Index + li_Start, Workspace.Project.DistanceUnit)
            End If
            ' Using the same X for both points makes the line vertical, and the Y values run it
            ' from 0 to 1.
            lo_Series.X(1) = lo_Series.X(0)
            lo_Series.Y(0) = 0
            lo_Series.Y(1) = 1

            lo_Series.LineStyle.Color = System.Drawing.Color.Red
            lo_Series.LineStyle.Pattern = LinePatternEnum.Solid
            lo_Series.LineStyle.Thickness = 2
            lo_Series.SymbolStyle.Shape = SymbolShapeEnum.None
        Next

        aoChart.ResumePainting()
    End Sub
End Class
End Namespace
