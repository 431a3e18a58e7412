' Draws the smoothness assurance charts on a ChartEx: continuous ride quality traces,
' fixed-interval segment bars, histograms, comparison traces and grinding-location bands. The
' public entry points that build a whole chart bracket their work with
' SuspendPainting/ResumePainting and call Initialize first. Then they add data series, threshold
' lines and event markers, and finish with ArrangeElements and FormatAxisAnnotation. The private
' and Friend helpers each add one series or zone to a chart that the caller has already set up.
' Results before and after grinding are told apart by series label, style code and colour
' (red/SandyBrown for before, blue/RoyalBlue for after).
Imports LORDATIX.UI.Win

Namespace Analyses.SAM
''' <summary>
''' Holds only shared members; the private constructor keeps it from being instantiated.
''' </summary>
Public NotInheritable Class Charts
    Private Sub New()
    End Sub

    ''' <summary>
    ''' Appends one labelled continuous result series to a chart that is already initialized; it
    ''' neither initializes nor suspends painting, so the caller owns chart setup and layout.
    ''' </summary>
    Public Shared Sub DrawContinuous(ByVal aoChart As ChartEx, ByVal aoAnalysis As ZaldaTix.Common.Analyses.SAM.Analysis, ByVal aResult As ZaldaTix.Common.Analyses.RQ.ResultsContinuous, ByVal aLabel As String, ByVal aUnits As ZaldaTix.Common.UnitInformation)
        ' X locations are always taken from the file of the first selected profile, so the
        ' analysis must have at least one selected profile.
        Dim loFile As LORDATIX.Profiles.DataFile = aoAnalysis.SelectedProfiles(0).Expand(aoAnalysis.FilesReadOnly).File
        Dim loSeries As C1.Win.C1Chart.ChartDataSeries
        Dim larrData() As Single

        loSeries = aoChart.AddSeriesWithStyle
        loSeries.Label = aLabel

        ' X values come from the uncropped start/stop indices while Y values come from the cropped
        ' output, so both must describe the same span for the point counts to line up.
        Utils.AddLocationsToChart(loFile, aResult.UncroppedStartIndex.GetValue(), aResult.UncroppedStopIndex.GetValue(), loSeries)
        ' Values are converted to the caller's ride quality unit only when the output carries a
        ' unit; unitless output is read as stored.
        If aResult.OutputCropped.HasUnits Then
            larrData = aResult.OutputCropped.GetValues(aUnits.RideQualityUnit)
        Else
            larrData = aResult.OutputCropped.GetValues
        End If
        ' The leave-out status is applied to the array before it is copied into the series, so the
        ' series receives the adjusted values.
        Utils.RemoveLeaveOuts(larrData, aResult.LeaveOutStatusCropped.GetValues)
        loSeries.Y.CopyDataIn(larrData)
    End Sub

    ''' <summary>
    ''' Builds the full continuous ride quality chart with up to two traces, before and after
    ''' grinding, plus a threshold line. RN uses a fixed, reversed 0–5 deficiency axis, and other
    ''' indices use the threshold's unit.
    ''' </summary>
    Public Shared Sub DrawContinuous(ByVal aoChart As ChartEx, ByVal abPrinting As Boolean, ByVal aoAnalysis As ZaldaTix.Common.Analyses.SAM.Analysis, ByVal aInputs As ZaldaTix.Common.Analyses.SAM.RideQualityInputs, ByVal aBeforeGrinding As ZaldaTix.Common.Analyses.RQ.ResultsContinuous, ByVal aAfterGrinding As ZaldaTix.Common.Analyses.RQ.ResultsContinuous)
        Dim loFile As LORDATIX.Profiles.DataFile = aoAnalysis.SelectedProfiles(0).Expand(aoAnalysis.FilesReadOnly).File
        Dim loTemplate As ChartTemplate
        Dim loSeries As C1.Win.C1Chart.ChartDataSeries
        Dim lThreshold As LORDATIX.Properties.TGSingle
        Dim lnIndex As ZaldaTix.Common.RideQualityIndex
        Dim leRQIndexUnit As LORDATIX.Units.eUnit
        Dim larrData() As Single

        ' The template differs for printing and screen, and the explicit line colours below are
        ' set only for screen output.
        loTemplate = Utils.GetChartTemplate(abPrinting)

        lThreshold = aInputs.Threshold
        lnIndex = aInputs.RideQualityIndex

        ' Painting stays suspended until ResumePainting at the end, so the chart is redrawn once
        ' after all series and axes are set.
        aoChart.SuspendPainting()

        ' Initialize resets the chart, so any series left from an earlier draw are gone before the
        ' new ones are added.
        aoChart.Initialize(True, loTemplate)
        aoChart.ChartArea.AxisX.Text = ZaldaTix.Common.Workspace.Project.LocationText
        aoChart.ChartGroups.Group0.ChartType = C1.Win.C1Chart.Chart2DTypeEnum.XYPlot
        ' For RN, leRQIndexUnit is never assigned and keeps its default value, which makes both
        ' branches below read values without a unit conversion.
        If lnIndex = ZaldaTix.Common.RideQualityIndex.RN Then
            aoChart.ChartArea.AxisY.Reversed = True
            aoChart.ChartArea.AxisY.Min = 0
            aoChart.ChartArea.AxisY.Max = 5
            aoChart.ChartArea.AxisY.Text = ZaldaTix.Languages.Strings.RNDeficiency
        Else
            ' For non-RN indices, the traces are converted to the threshold's unit so that data
            ' and threshold line share one scale.
            leRQIndexUnit = lThreshold.Unit.ID
            aoChart.ChartArea.AxisY.Text = ZaldaTix.Common.RQIndexType.ToString(lnIndex) & lThreshold.Unit.ToString(LORDATIX.Units.UnitFormat.ShortNameSpaceAndParantheses)
        End If

        ' The before-grinding trace is drawn only once the analysis has run and a result was
        ' supplied; the legend is switched on here.
        If aoAnalysis.Analyzed AndAlso aBeforeGrinding IsNot Nothing Then
            aoChart.Legend.Visible = True
            loSeries = aoChart.AddSeriesWithStyle("1") 'This code is used to distinguish both series in the profile viewer.
            loSeries.Label = ZaldaTix.Languages.Strings.NoGrinding
            ' On screen the trace is thin solid red; when printing, the style from
            ' AddSeriesWithStyle and the print template is kept.
            If abPrinting = False Then
                loSeries.LineStyle.Color = System.Drawing.Color.Red
                loSeries.LineStyle.Pattern = C1.Win.C1Chart.LinePatternEnum.Solid
                loSeries.LineStyle.Thickness = 1
            End If

            Utils.AddLocationsToChart(loFile, aBeforeGrinding.UncroppedStartIndex.GetValue(), aBeforeGrinding.UncroppedStopIndex.GetValue(), loSeries)
            ' This compares the enum against its default value: if it was never set (the RN case),
            ' the cropped output is read without conversion.
            If leRQIndexUnit = Nothing Then
                larrData = aBeforeGrinding.OutputCropped.GetValues
            Else
                larrData = aBeforeGrinding.OutputCropped.GetValues(leRQIndexUnit)
            End If
            Utils.RemoveLeaveOuts(larrData, aBeforeGrinding.LeaveOutStatusCropped.GetValues)
            loSeries.Y.CopyDataIn(larrData)
        End If

        ' The after-grinding trace is added only when grinding was applied and a result exists; it
        ' gets style code "2" and is blue on screen.
        If aoAnalysis.Grinded AndAlso aAfterGrinding IsNot Nothing Then
            loSeries = aoChart.AddSeriesWithStyle("2") 'This code is used to distinguish both series in the profile viewer.
            loSeries.Label = ZaldaTix.Languages.Strings.AfterGrinding
            If abPrinting = False Then
                loSeries.LineStyle.Color = System.Drawing.Color.Blue
                loSeries.LineStyle.Pattern = C1.Win.C1Chart.LinePatternEnum.Solid
                loSeries.LineStyle.Thickness = 1
            End If

            Utils.AddLocationsToChart(loFile, aAfterGrinding.UncroppedStartIndex.GetValue(), aAfterGrinding.UncroppedStopIndex.GetValue(), loSeries)
            If leRQIndexUnit = Nothing Then
                larrData = aAfterGrinding.OutputCropped.GetValues
            Else
                larrData = aAfterGrinding.OutputCropped.GetValues(leRQIndexUnit)
            End If
            Utils.RemoveLeaveOuts(larrData, aAfterGrinding.LeaveOutStatusCropped.GetValues)
            loSeries.Y.CopyDataIn(larrData)
        End If

        'Adjust min value to make the threshold more visible.
        If aoChart.ChartGroups.Group0.ChartData.MinY >= lThreshold.GetValue() Then
            ' Example: threshold 1.5 and lowest plotted value 2.0 means autoscaling would start
            ' near 2.0 and leave the threshold line at or below the bottom edge; forcing Min to 0
            ' keeps it inside the plot.
            aoChart.ChartArea.AxisY.Min = 0
        End If

        ' Event markers are added before the threshold series, so they go onto the chart while it
        ' still holds only the result traces.
        Utils.ShowEventMarkers(aoAnalysis.SelectedProfiles, aoChart)
        ' The threshold is drawn last among the data series because its X span is measured from
        ' the series already in Group0.
        DrawContinuousThreshold(aoChart.ChartGroups.Group0.ChartData, lThreshold.GetValue())

        ' Layout and axis annotation formatting run after all data is in place so that they see
        ' the final axis ranges.
        aoChart.ArrangeElements()
        aoChart.FormatAxisAnnotation(C1.Win.C1Chart.AxisIdEnum.X)
        aoChart.FormatAxisAnnotation(C1.Win.C1Chart.AxisIdEnum.Y)

        aoChart.ResumePainting()
    End Sub

    ''' <summary>
    ''' Adds a thick red horizontal line at aThreshold, with no legend entry, reaching from the
    ''' smallest to the largest X found in aChartData by Utils; call it after the data series are
    ''' added.
    ''' </summary>
    Friend Shared Sub DrawContinuousThreshold(ByVal aChartData As C1.Win.C1Chart.ChartData, ByVal aThreshold As Double)
        Dim loSeries As C1.Win.C1Chart.ChartDataSeries

        ' Two points at the same Y give a horizontal segment; symbols are turned off so only the
        ' line shows.
        loSeries = aChartData.SeriesList.AddNewSeries()
        loSeries.LegendEntry = False
        loSeries.LineStyle.Color = System.Drawing.Color.Red
        loSeries.LineStyle.Pattern = C1.Win.C1Chart.LinePatternEnum.Solid
        loSeries.LineStyle.Thickness = 2
        loSeries.SymbolStyle.Shape = C1.Win.C1Chart.SymbolShapeEnum.None
        loSeries.PointData.Length = 2
        loSeries.X(0) = Utils.FindChartMinX(aChartData)
        loSeries.Y(0) = aThreshold
        loSeries.X(1) = Utils.FindChartMaxX(aChartData)
        loSeries.Y(1) = aThreshold
    End Sub

    ''' <summary>
    ''' Draws one trace per entry of aoComparisons, using the comparison type chosen in the analysis
    ''' to decide how each value is read and drawn. Each trace is labelled with the file name, the
    ''' profile name and whether it was taken before or after grinding.
    ''' </summary>
    Public Shared Sub DrawComparison(ByVal aoChart As ChartEx, ByVal aoAnalysis As ZaldaTix.Common.Analyses.SAM.Analysis, ByVal aoComparisons As IReadOnlyDictionary(Of ZaldaTix.Common.Analyses.SAM.SAMResultKey, ZaldaTix.Common.TGClass), ByVal abPrinting As Boolean)
        Dim lsLabel As String
        Dim loFile As LORDATIX.Profiles.DataFile
        Dim loProfile As LORDATIX.Profiles.Profile

        aoChart.SuspendPainting()

        ' The chart is rebuilt from scratch; when the analysis has not run, only event markers and
        ' axis formatting are applied.
        aoChart.Initialize(True, Utils.GetChartTemplate(abPrinting))
        aoChart.ChartArea.AxisX.Text = ZaldaTix.Common.Workspace.Project.LocationText

        If aoAnalysis.Analyzed Then
            aoChart.Legend.Visible = True
            ' All entries are treated as the same result type, selected by ComparisonType; a value
            ' of another type would fail the assignment to the typed local at run time.
            Select Case aoAnalysis.ComparisonInputs.ComparisonType.GetValue
                Case ZaldaTix.Common.Analyses.SAM.ComparisonType.eComparisonType.Profilograph
                    Dim loPGResult As ZaldaTix.Common.Analyses.PG.Result
                    For Each lokvPair In aoComparisons
                        loFile = aoAnalysis.FilesReadOnly(lokvPair.Key.DataFileKey)
                        loProfile = loFile.Profiles(lokvPair.Key.ProfileKey)
                        lsLabel = loFile.Name & "_" & loProfile.Name.GetValue

                        If lokvPair.Key.AfterGrinding Then
                            lsLabel &= ": " & ZaldaTix.Languages.Strings.AfterGrinding
                        Else
                            lsLabel &= ": " & ZaldaTix.Languages.Strings.NoGrinding
                        End If
                        ' The Y-axis title is reset on every pass, so the unit shown is the one
                        ' from the last pair in the dictionary's enumeration order.
                        loPGResult = lokvPair.Value
                        ' Leave-outs come from the analysis selection rather than from the result
                        ' itself, unlike the continuous chart.
                        DrawProfilograph(aoChart, loPGResult, aoAnalysis.SelectionLeaveOutStatus, loFile, lsLabel)
                        aoChart.ChartArea.AxisY.Text = ZaldaTix.Languages.Strings.ProfilographResponse & loPGResult.TraceCropped.Unit.ToString(LORDATIX.Units.UnitFormat.ShortNameSpaceAndParantheses)
                    Next
                Case ZaldaTix.Common.Analyses.SAM.ComparisonType.eComparisonType.RollingStraightedge
                    Dim loRSEResult As ZaldaTix.Common.Analyses.RSE.Result
                    For Each lokvPair In aoComparisons
                        loFile = aoAnalysis.FilesReadOnly(lokvPair.Key.DataFileKey)
                        loProfile = loFile.Profiles(lokvPair.Key.ProfileKey)
                        lsLabel = loFile.Name & "_" & loProfile.Name.GetValue

                        If lokvPair.Key.AfterGrinding Then
                            lsLabel &= ": " & ZaldaTix.Languages.Strings.AfterGrinding
                        Else
                            lsLabel &= ": " & ZaldaTix.Languages.Strings.NoGrinding
                        End If
                        loRSEResult = lokvPair.Value
                        DrawRSE(aoChart, loRSEResult, aoAnalysis.SelectionLeaveOutStatus, loFile, lsLabel)
                        aoChart.ChartArea.AxisY.Text = ZaldaTix.Languages.Strings.SurfaceDeviation & loRSEResult.DeviationCropped.Unit.ToString(LORDATIX.Units.UnitFormat.ShortNameSpaceAndParantheses)
                    Next
                Case ZaldaTix.Common.Analyses.SAM.ComparisonType.eComparisonType.RawProfile
                    Dim loProfileResult As ZaldaTix.Common.WavelengthFilterResults
                    For Each lokvPair In aoComparisons
                        loFile = aoAnalysis.FilesReadOnly(lokvPair.Key.DataFileKey)
                        loProfile = loFile.Profiles(lokvPair.Key.ProfileKey)
                        lsLabel = loFile.Name & "_" & loProfile.Name.GetValue

                        If lokvPair.Key.AfterGrinding Then
                            lsLabel &= ": " & ZaldaTix.Languages.Strings.AfterGrinding
                        Else
                            lsLabel &= ": " & ZaldaTix.Languages.Strings.NoGrinding
                        End If
                        loProfileResult = lokvPair.Value
                        DrawProfile(aoChart, loProfileResult, aoAnalysis.SelectionLeaveOutStatus, loFile, lsLabel)
                        ' Raw profiles are labelled in the project's elevation unit, which is the
                        ' same unit DrawProfile converts the values into.
                        aoChart.ChartArea.AxisY.Text = ZaldaTix.Languages.Strings.Elevation & LORDATIX.Units.UnitConversion.Units(ZaldaTix.Common.Workspace.Project.ElevationUnit).ToString(LORDATIX.Units.UnitFormat.ShortNameSpaceAndParantheses)
                    Next
            End Select

        End If

        Utils.ShowEventMarkers(aoAnalysis.SelectedProfiles, aoChart)

        aoChart.ArrangeElements()
        aoChart.FormatAxisAnnotation(C1.Win.C1Chart.AxisIdEnum.X)
        aoChart.FormatAxisAnnotation(C1.Win.C1Chart.AxisIdEnum.Y)
        aoChart.ResumePainting()
    End Sub

    ''' <summary>
    ''' Draws fixed-interval segment values as flat area bars (Group1) against a threshold line
    ''' (Group0) for one result item. Bars before grinding are SandyBrown and bars after grinding
    ''' are RoyalBlue, and only the first bar of each kind gets a legend entry.
    ''' </summary>
    Public Shared Sub DrawFixed(ByVal aoChart As ChartEx, ByVal abPrinting As Boolean, ByVal aiItemNumber As ZaldaTix.Common.Analyses.SAM.eSAMResultItemNumber)
        Dim bAtLeastOneBeforeGrindingSegmentDrawn As Boolean
        Dim bAtLeastOneAfterGrindingSegmentDrawn As Boolean
        Dim bReversed As Boolean
        Dim bDrawValue As Single
        Dim loSeries As C1.Win.C1Chart.ChartDataSeries
        Dim loTemplate As ChartTemplate
        Dim loAnalysis As ZaldaTix.Common.Analyses.SAM.Analysis
        Dim loFile As LORDATIX.Profiles.DataFile
        Dim lnHighestValue As Double

        loTemplate = Utils.GetChartTemplate(abPrinting)

        ' The analysis is taken from the workspace project, not passed in, so the project must
        ' already hold a smoothness assurance analysis.
        loAnalysis = CType(ZaldaTix.Common.Workspace.Project.Analyses(ZaldaTix.Common.eAnalysisType.SmoothnessAssurance), ZaldaTix.Common.Analyses.SAM.Analysis)
        ' For RN the axes are fixed at 0–5 and reversed, and every plotted value is mirrored as 5
        ' minus the value.
        bReversed = loAnalysis.SelectedFixedInterval.RideQualityIndex = ZaldaTix.Common.RideQualityIndex.RN
        loFile = loAnalysis.SelectedProfiles(0).Expand(loAnalysis.FilesReadOnly).File

        aoChart.SuspendPainting()

        aoChart.Initialize(True, loTemplate)
        ' Group1 in the chart library plots against AxisY2, so the Y and Y2 axes are configured
        ' identically to keep bars and threshold on one scale.
        aoChart.ChartGroups.Group0.ChartType = C1.Win.C1Chart.Chart2DTypeEnum.XYPlot
        aoChart.ChartGroups.Group1.ChartType = C1.Win.C1Chart.Chart2DTypeEnum.Area
        aoChart.ChartArea.AxisX.Text = ZaldaTix.Common.Workspace.Project.LocationText
        aoChart.ChartArea.AxisY2.AnnoFormat = C1.Win.C1Chart.FormatEnum.DefaultNumber
        aoChart.ChartArea.AxisY2.Font = loTemplate.AxisFont
        aoChart.ChartArea.AxisY.Min = 0
        aoChart.ChartArea.AxisY2.Min = 0
        If bReversed = True Then
            aoChart.ChartArea.AxisY.Max = 5
            aoChart.ChartArea.AxisY.Reversed = True
            aoChart.ChartArea.AxisY.Text = ZaldaTix.Languages.Strings.RNDeficiency
            aoChart.ChartArea.AxisY2.Max = 5
            aoChart.ChartArea.AxisY2.Reversed = True
        Else
            aoChart.ChartArea.AxisY.AutoMax = True
            aoChart.ChartArea.AxisY.Text = ZaldaTix.Common.RQIndexType.ToString(loAnalysis.SelectedFixedInterval.RideQualityIndex) & loAnalysis.SelectedFixedInterval.Threshold.Unit.ToString(LORDATIX.Units.UnitFormat.ShortNameSpaceAndParantheses)
            aoChart.ChartArea.AxisY2.AutoMax = True
        End If

        aoChart.Legend.Visible = True

        ' The second argument of RQFixed selects the result set: False gives the values before
        ' grinding and True gives the values after grinding.
        If loAnalysis.Analyzed Then
            Dim loSegStats As IList(Of ZaldaTix.Common.SegmentStats)
            loSegStats = loAnalysis.Results.RQFixed(aiItemNumber, False).SegmentStats
            For lnIndex As Integer = 0 To loSegStats.Count - 1
                ' Segments that are invalid or marked as left out are skipped, so they leave gaps
                ' in the bar sequence.
                If loSegStats(lnIndex).Valid Then
                    If loSegStats(lnIndex).LeaveOut = False Then
                        ' Each segment becomes its own two-point area series, which fills a
                        ' rectangle from its start location to its stop location at height
                        ' bDrawValue.
                        loSeries = aoChart.ChartGroups.Group1.ChartData.SeriesList.AddNewSeries()
                        ' The legend flag makes only the first drawn segment carry the "no
                        ' grinding" label; later bars are unlabelled so the legend shows a single
                        ' entry.
                        If bAtLeastOneBeforeGrindingSegmentDrawn = True Then
                            loSeries.LegendEntry = False
                        Else
                            loSeries.Label = ZaldaTix.Languages.Strings.NoGrinding
                            loSeries.LegendEntry = True
                            bAtLeastOneBeforeGrindingSegmentDrawn = True
                        End If
                        loSeries.LineStyle.Color = System.Drawing.Color.SandyBrown
                        loSeries.PointData.Length = 2
                        loSeries.SymbolStyle.Shape = C1.Win.C1Chart.SymbolShapeEnum.None
                        ' The X positions use mileposts or distance depending on the project
                        ' setting, looked up at the segment's start and stop sample indices.
                        If ZaldaTix.Common.Workspace.Project.UsingMileposts.GetValue() = True Then
                            loSeries.X(0) = loFile.Mileposts.GetValue(loSegStats(lnIndex).StartIndex.GetValue())
                            loSeries.X(1) = loFile.Mileposts.GetValue(loSegStats(lnIndex).StopIndex.GetValue())
                        Else
                            loSeries.X(0) = loFile.Distance.GetValue(loSegStats(lnIndex).StartIndex.GetValue())
                            loSeries.X(1) = loFile.Distance.GetValue(loSegStats(lnIndex).StopIndex.GetValue())
                        End If
                        ' Example: for RN a segment value of 3.5 is plotted at 5 − 3.5 = 1.5.
                        If bReversed Then
                            bDrawValue = 5 - loSegStats(lnIndex).Value.GetValue()
                        Else
                            bDrawValue = loSegStats(lnIndex).Value.GetValue()
                        End If
                        loSeries.Y(0) = bDrawValue
                        loSeries.Y(1) = bDrawValue
                    End If
                End If
            Next
        End If

        If loAnalysis.Grinded Then
            bAtLeastOneBeforeGrindingSegmentDrawn = False
            Dim loSegStats As IList(Of ZaldaTix.Common.SegmentStats)
            ' The after-grinding segments are drawn the same way, in semi-transparent RoyalBlue
            ' (alpha 230), with their own legend label.
            loSegStats = loAnalysis.Results.RQFixed(aiItemNumber, True).SegmentStats
            For lnIndex As Integer = 0 To loSegStats.Count - 1
                If loSegStats(lnIndex).Valid = True Then
                    If loSegStats(lnIndex).LeaveOut = False Then
                        loSeries = aoChart.ChartGroups.Group1.ChartData.SeriesList.AddNewSeries()
                        If bAtLeastOneAfterGrindingSegmentDrawn = True Then
                            loSeries.LegendEntry = False
                        Else
                            loSeries.Label = ZaldaTix.Languages.Strings.AfterGrinding
                            loSeries.LegendEntry = True
                            bAtLeastOneAfterGrindingSegmentDrawn = True
                        End If
                        loSeries.LineStyle.Color = System.Drawing.Color.FromArgb(230, System.Drawing.Color.RoyalBlue)
                        loSeries.PointData.Length = 2
                        loSeries.SymbolStyle.Shape = C1.Win.C1Chart.SymbolShapeEnum.None
                        If ZaldaTix.Common.Workspace.Project.UsingMileposts.GetValue() = True Then
                            loSeries.X(0) = loFile.Mileposts.GetValue(loSegStats(lnIndex).StartIndex.GetValue())
                            loSeries.X(1) = loFile.Mileposts.GetValue(loSegStats(lnIndex).StopIndex.GetValue())
                        Else
                            loSeries.X(0) = loFile.Distance.GetValue(loSegStats(lnIndex).StartIndex.GetValue())
                            loSeries.X(1) = loFile.Distance.GetValue(loSegStats(lnIndex).StopIndex.GetValue())
                        End If
                        If bReversed Then
                            bDrawValue = 5 - loSegStats(lnIndex).Value.GetValue()
                        Else
                            bDrawValue = loSegStats(lnIndex).Value.GetValue()
                        End If
                        loSeries.Y(0) = bDrawValue
                        loSeries.Y(1) = bDrawValue
                    End If
                End If
            Next
        End If

        'Draw the line at the threshold.
        loSeries = aoChart.ChartGroups.Group0.ChartData.SeriesList.AddNewSeries()
        ' The threshold goes into Group0, the XY line group, so it is drawn as a red line over the
        ' Group1 area bars.
        loSeries.LegendEntry = False
        loSeries.LineStyle.Color = System.Drawing.Color.Red
        loSeries.LineStyle.Pattern = C1.Win.C1Chart.LinePatternEnum.Solid
        loSeries.LineStyle.Thickness = 3
        loSeries.SymbolStyle.Shape = C1.Win.C1Chart.SymbolShapeEnum.None
        loSeries.PointData.Length = 2
        ' The threshold spans the X range of the segment bars only.
        ' On the reversed RN deficiency axes the threshold is mirrored the same way as the bars.
        If bReversed Then
            ' Example: an RN threshold of 2.5 is plotted at 5 − 2.5 = 2.5, and a threshold of 1.0
            ' is plotted at 4.0.
            bDrawValue = 5 - loAnalysis.SelectedFixedInterval.Threshold.GetValue()
        Else
            bDrawValue = loAnalysis.SelectedFixedInterval.Threshold.GetValue()
        End If
        ' The X span is read from Group1's data, so it covers every bar added above in both
        ' grinding states.
        loSeries.X(0) = aoChart.ChartGroups.Group1.ChartData.MinX
        loSeries.Y(0) = bDrawValue
        loSeries.X(1) = aoChart.ChartGroups.Group1.ChartData.MaxX
        loSeries.Y(1) = bDrawValue

        'Find out what the highest value is, so that both main threshold line and reference threshold line come as high as the highest of all results would.
        'This is to correct an oversight in the original program, it will make the profiles show more clearly.
        lnHighestValue = Math.Max(aoChart.ChartGroups.Group0.ChartData.MaxY, aoChart.ChartGroups.Group1.ChartData.MaxY)
        ' A hidden one-point series at the highest Y is added to whichever group peaks lower, so
        ' both axes autoscale to the same top. Example: Group0 MaxY 2.0 and Group1 MaxY 3.4 add a
        ' hidden point at 3.4 in Group0.
        If aoChart.ChartGroups.Group0.ChartData.MaxY < lnHighestValue Then
            loSeries = aoChart.ChartGroups.Group0.ChartData.SeriesList.AddNewSeries()
            loSeries.Display = C1.Win.C1Chart.SeriesDisplayEnum.Hide
            loSeries.LegendEntry = False
            loSeries.PointData.Length = 1
            loSeries.X(0) = aoChart.ChartGroups.Group0.ChartData.MinX
            loSeries.Y(0) = lnHighestValue
        ElseIf aoChart.ChartGroups.Group1.ChartData.MaxY < lnHighestValue Then
            loSeries = aoChart.ChartGroups.Group1.ChartData.SeriesList.AddNewSeries()
            loSeries.Display = C1.Win.C1Chart.SeriesDisplayEnum.Hide
            loSeries.LegendEntry = False
            loSeries.PointData.Length = 1
            loSeries.X(0) = aoChart.ChartGroups.Group1.ChartData.MinX
            loSeries.Y(0) = lnHighestValue
        End If

        aoChart.ArrangeElements()
        aoChart.FormatAxisAnnotation(C1.Win.C1Chart.AxisIdEnum.X)
        aoChart.FormatAxisAnnotation(C1.Win.C1Chart.AxisIdEnum.Y)
        aoChart.FormatAxisAnnotation(C1.Win.C1Chart.AxisIdEnum.Y2)

        aoChart.ResumePainting()
    End Sub

    ''' <summary>
    ''' Redraws the grinding locations as alarm-zone rectangles on the plot area, one for each
    ''' enabled location that overlaps the section, spanning aMinY to aMaxY.
    ''' </summary>
    Public Shared Sub DrawGrindingLocations(ByVal aChart As LORDATIX.UI.Win.ChartEx, ByVal aFile As LORDATIX.Profiles.DataFile, ByVal aSection As LORDATIX.Profiles.Section, ByVal aGrindingLocations As IEnumerable(Of ZaldaTix.Common.Analyses.Grinding.GrindingLocation), ByVal aMinY As Double, ByVal aMaxY As Double)
        Dim laZones As C1.Win.C1Chart.AlarmZonesCollection = aChart.ChartArea.PlotArea.AlarmZones
        Dim larrLocations() As Double

        ' Chart X positions for the section's index range; the intersection indices below are used
        ' directly as positions in this array.
        larrLocations = Utils.GetLocations(aFile, aSection.StartIndex, aSection.StopIndex)

        aChart.BeginUpdate()
        ' Existing zones are cleared between BeginUpdate and EndUpdate, so the chart shows only
        ' the current set and refreshes once.
        laZones.Clear()

        ' Locations whose Enabled property is false are filtered out and never drawn.
        For Each lGrLoc In aGrindingLocations.Where(Function(item) item.Enabled.GetValue())
            'Find intersection of given section and grinding location segment
            Dim loIntersection As ValueTuple(Of Integer, Integer)
            Dim lnStartIndex As Integer
            Dim lnStopIndex As Integer
            loIntersection = lGrLoc.Intersect(aSection.StartIndex, aSection.StopIndex, True)
            lnStartIndex = loIntersection.Item1
            lnStopIndex = loIntersection.Item2
            ' A returned index of -1 means the location does not overlap the section, and no zone
            ' is added for it.
            If lnStartIndex <> -1 AndAlso lnStopIndex <> -1 Then
                AddGrindingLocation(laZones, larrLocations(lnStartIndex), aMinY, larrLocations(lnStopIndex), aMaxY)
            End If
        Next

        aChart.EndUpdate()
    End Sub

    ''' <summary>
    ''' Creates one visible SandyBrown rectangle zone covering aMinX–aMaxX horizontally and
    ''' aMinY–aMaxY vertically.
    ''' </summary>
    Private Shared Sub AddGrindingLocation(ByVal aZones As C1.Win.C1Chart.AlarmZonesCollection, ByVal aMinX As Double, ByVal aMinY As Double, ByVal aMaxX As Double, ByVal aMaxY As Double)
        Dim loZone As C1.Win.C1Chart.AlarmZone

        loZone = New C1.Win.C1Chart.AlarmZone
        ' Each zone is named after the current count ("0", "1", …), which gives distinct names
        ' within one cleared collection.
        loZone.Name = aZones.Count.ToString(System.Globalization.CultureInfo.InvariantCulture)
        loZone.BackColor = System.Drawing.Color.SandyBrown
        loZone.ForeColor = System.Drawing.Color.SandyBrown
        loZone.Shape = C1.Win.C1Chart.AlarmZoneShapeEnum.Rectangle
        loZone.NearExtent = aMinX
        loZone.FarExtent = aMaxX
        loZone.LowerExtent = aMinY
        loZone.UpperExtent = aMaxY
        loZone.Visible = True

        aZones.Add(loZone)
    End Sub

    ''' <summary>
    ''' Adds a series with no data points, used only to put a SandyBrown "Grinding locations" entry
    ''' in the legend; the zones themselves cannot have legend entries.
    ''' </summary>
    Friend Shared Sub AddGrindingLocationsLegend(ByVal aSeries As C1.Win.C1Chart.ChartDataSeriesCollection)
        Dim loDummySeries As C1.Win.C1Chart.ChartDataSeries

        loDummySeries = aSeries.AddNewSeries()
        loDummySeries.Label = "Grinding locations"
        loDummySeries.LegendEntry = True
        loDummySeries.LineStyle.Color = System.Drawing.Color.SandyBrown
        loDummySeries.SymbolStyle.Shape = C1.Win.C1Chart.SymbolShapeEnum.None
    End Sub

    ''' <summary>
    ''' Draws a histogram of ride quality occurrences, given in percent, as one area bar per bin.
    ''' The chart is inverted so the value axis and the occurrence axis swap places, and a red line
    ''' marks the threshold. Bars after grinding are RoyalBlue and bars before grinding are
    ''' SandyBrown.
    ''' </summary>
    Public Shared Sub DrawHistogram(ByVal aoChart As ChartEx, ByVal abPrinting As Boolean, ByVal aInputs As ZaldaTix.Common.Analyses.SAM.RideQualityInputs, ByVal aResults As ZaldaTix.Common.HistogramResults, ByVal abAfterGrinding As Boolean)
        Dim lnIndex As Integer
        Dim lnStopIndex As Integer
        Dim loColor As System.Drawing.Color
        Dim loSeries As C1.Win.C1Chart.ChartDataSeries
        Dim lThreshold As LORDATIX.Properties.TGSingle
        Dim loRQIndex As ZaldaTix.Common.RideQualityIndex

        If abAfterGrinding Then
            loColor = System.Drawing.Color.RoyalBlue
        Else
            loColor = System.Drawing.Color.SandyBrown
        End If

        lThreshold = aInputs.Threshold
        loRQIndex = aInputs.RideQualityIndex

        aoChart.SuspendPainting()

        aoChart.Initialize(True, Utils.GetChartTemplate(abPrinting))
        ' Inverted swaps the roles of the X and Y axes on screen, so the bin bounds (X) run along
        ' the vertical axis and the percentages (Y) run along the horizontal one.
        aoChart.ChartArea.Inverted = True
        aoChart.Legend.Visible = False
        aoChart.ChartGroups.Group0.ChartType = C1.Win.C1Chart.Chart2DTypeEnum.XYPlot
        aoChart.ChartGroups.Group1.ChartType = C1.Win.C1Chart.Chart2DTypeEnum.Area
        aoChart.ChartArea.AxisX.Min = 0
        ' For RN the value axis is reversed to match the continuous and fixed-interval charts; it
        ' is labelled as a deficiency but has no fixed maximum here.
        If loRQIndex = ZaldaTix.Common.RideQualityIndex.RN Then
            aoChart.ChartArea.AxisX.Reversed = True
            aoChart.ChartArea.AxisX.Text = ZaldaTix.Languages.Strings.RNDeficiency
        Else
            aoChart.ChartArea.AxisX.Reversed = False
            aoChart.ChartArea.AxisX.Text = ZaldaTix.Common.RQIndexType.ToString(loRQIndex) & lThreshold.Unit.ToString(LORDATIX.Units.UnitFormat.ShortNameSpaceAndParantheses)
        End If
        ' Occurrences are percentages, so Y and Y2 are pinned to 0–100.
        aoChart.ChartArea.AxisY.Min = 0
        aoChart.ChartArea.AxisY.Max = 100
        If abAfterGrinding Then
            aoChart.ChartArea.AxisY.Text = ZaldaTix.Languages.Strings.Occurrences & " - " & ZaldaTix.Languages.Strings.AfterGrinding & " (%)"
        Else
            aoChart.ChartArea.AxisY.Text = ZaldaTix.Languages.Strings.Occurrences & " - " & ZaldaTix.Languages.Strings.NoGrinding & " (%)"
        End If
        aoChart.ChartArea.AxisY2.Min = 0
        aoChart.ChartArea.AxisY2.Max = 100

        ' With no bins, no bars and no threshold line are drawn; the chart is only initialized and
        ' laid out.
        If aResults.Statistic.Length > 0 Then
            ' A capped lower or upper bin is left out by moving the start or stop index. Example:
            ' with 10 bins and both bounds capped, lnIndex=1 and lnStopIndex=8, so bins 1 to 8 are
            ' drawn.
            If aResults.LowerBoundCapped.GetValue() = True Then
                lnIndex = 1
            Else
                lnIndex = 0
            End If
            If aResults.UpperBoundCapped.GetValue() = True Then
                lnStopIndex = aResults.Statistic.Length - 2
            Else
                lnStopIndex = aResults.Statistic.Length - 1
            End If

            ' lnIndex2 counts from 0, so the bin actually drawn is lnIndex + lnIndex2.
            For lnIndex2 As Integer = 0 To lnStopIndex - lnIndex
                loSeries = aoChart.ChartGroups.Group1.ChartData.SeriesList.AddNewSeries()
                loSeries.LineStyle.Color = loColor
                loSeries.PointData.Length = 2
                loSeries.SymbolStyle.Shape = C1.Win.C1Chart.SymbolShapeEnum.None
                ' Each bar is a two-point area series from the bin's lower bound to its upper
                ' bound, at a height equal to the bin's percentage.
                loSeries.X(0) = aResults.LowerBounds.GetValue(lnIndex + lnIndex2)
                loSeries.X(1) = aResults.UpperBounds.GetValue(lnIndex + lnIndex2)
                loSeries.Y(0) = aResults.Statistic.GetValue(lnIndex + lnIndex2)
                loSeries.Y(1) = aResults.Statistic.GetValue(lnIndex + lnIndex2)
            Next

            ' The threshold is a line at X = threshold running across the full 0–100 occurrence
            ' range, drawn in the XY group above the bars.
            loSeries = aoChart.ChartGroups.Group0.ChartData.SeriesList.AddNewSeries()
            loSeries.LineStyle.Color = System.Drawing.Color.Red
            loSeries.LineStyle.Pattern = C1.Win.C1Chart.LinePatternEnum.Solid
            loSeries.LineStyle.Thickness = 2
            loSeries.SymbolStyle.Shape = C1.Win.C1Chart.SymbolShapeEnum.None
            loSeries.PointData.Length = 2
            loSeries.X(0) = lThreshold.GetValue
            loSeries.Y(0) = 0
            loSeries.X(1) = lThreshold.GetValue
            loSeries.Y(1) = 100
        End If

        aoChart.ArrangeElements()
        aoChart.FormatAxisAnnotation(C1.Win.C1Chart.AxisIdEnum.X)

        aoChart.ResumePainting()
    End Sub

    ''' <summary>
    ''' Appends one profilograph trace: X comes from the result's distance index range and Y from
    ''' its cropped trace, after the given leave-out status is applied.
    ''' </summary>
    Private Shared Sub DrawProfilograph(ByVal aoChart As ChartEx, ByVal aoResult As ZaldaTix.Common.Analyses.PG.Result, ByVal aiLeaveOutStatus As IReadOnlyCollection(Of Integer), ByVal aoFile As LORDATIX.Profiles.DataFile, ByVal asLabel As String)
        Dim loSeries As C1.Win.C1Chart.ChartDataSeries
        Dim larrData() As Single

        loSeries = aoChart.AddSeriesWithStyle
        loSeries.Label = asLabel

        ' This uses DistanceStartIndex/DistanceStopIndex, unlike the uncropped indices used by the
        ' other trace helpers.
        Utils.AddLocationsToChart(aoFile, aoResult.DistanceStartIndex.GetValue(), aoResult.DistanceStopIndex.GetValue(), loSeries)
        larrData = aoResult.TraceCropped.GetValues
        Utils.RemoveLeaveOuts(larrData, aiLeaveOutStatus)
        loSeries.Y.CopyDataIn(larrData)
    End Sub

    ''' <summary>
    ''' Appends one rolling straightedge deviation trace, with X from the uncropped index range and
    ''' Y from the cropped deviation values.
    ''' </summary>
    Private Shared Sub DrawRSE(ByVal aoChart As ChartEx, ByVal aoResult As ZaldaTix.Common.Analyses.RSE.Result, ByVal aiLeaveOutStatus As IReadOnlyCollection(Of Integer), ByVal aoFile As LORDATIX.Profiles.DataFile, ByVal asLabel As String)
        Dim loSeries As C1.Win.C1Chart.ChartDataSeries
        Dim larrData() As Single

        loSeries = aoChart.AddSeriesWithStyle
        loSeries.Label = asLabel

        Utils.AddLocationsToChart(aoFile, aoResult.UncroppedStartIndex.GetValue(), aoResult.UncroppedStopIndex.GetValue(), loSeries)
        larrData = aoResult.DeviationCropped.GetValues
        Utils.RemoveLeaveOuts(larrData, aiLeaveOutStatus)
        loSeries.Y.CopyDataIn(larrData)
    End Sub

    ''' <summary>
    ''' Appends one filtered profile trace, with X from the uncropped index range and Y from the
    ''' cropped values.
    ''' </summary>
    Friend Shared Sub DrawProfile(ByVal aoChart As ChartEx, ByVal aoResult As ZaldaTix.Common.WavelengthFilterResults, ByVal aiLeaveOutStatus As IReadOnlyCollection(Of Integer), ByVal aoFile As LORDATIX.Profiles.DataFile, ByVal asLabel As String)
        Dim loSeries As C1.Win.C1Chart.ChartDataSeries
        Dim larrData() As Single

        loSeries = aoChart.AddSeriesWithStyle
        loSeries.Label = asLabel

        Utils.AddLocationsToChart(aoFile, aoResult.UncroppedStartIndex.GetValue(), aoResult.UncroppedStopIndex.GetValue(), loSeries)
        ' Values are converted to the project's elevation unit, which matches the Y-axis title set
        ' in DrawComparison.
        larrData = aoResult.CroppedValues.GetValues(ZaldaTix.Common.Workspace.Project.ElevationUnit)
        Utils.RemoveLeaveOuts(larrData, aiLeaveOutStatus)
        loSeries.Y.CopyDataIn(larrData)
    End Sub
End Class
End Namespace
