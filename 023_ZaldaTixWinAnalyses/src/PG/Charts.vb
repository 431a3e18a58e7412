' Draws the profilograph response charts of the analysis onto a ChartEx. DrawChart overlays the
' trace of every selected profile and adds basis crop lines. DrawDefectiveChart plots one profile
' with band lines for each lot and red scallops for the defects chosen by the scallop view
' setting. Both methods read the analysis and unit settings from the shared application project
' and do all drawing between SuspendPainting and ResumePainting. Nothing is plotted until the
' analysis has been analyzed. Each trace takes its X values from SetXYData over the file range its
' result covers and its Y values from the result's cropped trace.
Option Infer On

Imports LORDATIX.UI.Win
Imports ZaldaTix.Win.Utils

Namespace PG
	Public NotInheritable Class Charts
		Private Sub New()
		End Sub

		''' <summary>
		''' Adds one styled series per selected profile, then the event markers and the basis lines,
		''' and formats both axes only after ArrangeElements, once every series is in place.
		''' </summary>
		Public Shared Sub DrawChart(aoChart As ChartEx, abPrinting As Boolean)
			Dim loTemplate As ChartTemplate
			loTemplate = Utils.GetChartTemplate(abPrinting)
			Dim loAnalysis As Common.Analyses.PG.Analysis
			loAnalysis = DirectCast(Common.Application.Project.Analyses(Common.AnalysisType.eAnalysisType.PG), Common.Analyses.PG.Analysis)
			Dim leElevationUnit As LORDATIX.eUnit = Common.Application.Project.ElevationUnit

			aoChart.SuspendPainting()
			aoChart.Initialize(True, loTemplate)

			' If the analysis has not been run, the chart stays initialized but empty, and
			' ResumePainting below still runs so that the suspend is paired.
			If loAnalysis.Analyzed Then
				aoChart.Legend.Visible = True
				aoChart.ChartArea.AxisX.Text = Common.Application.Project.LocationText
				aoChart.ChartArea.AxisY.Text = Languages.My.Resources.Strings.ProfilographResponse & LORDATIX.UnitConversion.Unit(leElevationUnit).ToString(LORDATIX.eUnitFormat.Symbol)
				For Each loSelection As Common.SelectedProfile In loAnalysis.SelectedProfiles
					Dim loExpanded As Common.ExpandedSelection = loSelection.Expand(loAnalysis.FilesReadOnly)
					' Results are looked up by selection key, so every selected profile is
					' expected to have a result entry.
					Dim loResult As Common.Analyses.PG.Result = loAnalysis.Results(loSelection.Key)
					Dim loSeries As C1.Win.C1Chart.ChartDataSeries
					loSeries = aoChart.AddSeriesWithStyle()
					loSeries.Display = C1.Win.C1Chart.SeriesDisplayEnum.ExcludeHoles
					loSeries.Label = loExpanded.Title
					'Note that the loResult.TraceCropped reflects the current filtering.
					SetXYData(loExpanded.File, loExpanded.Section.StartIndex + loResult.DistanceStartIndex.GetValue, loExpanded.Section.StartIndex + loResult.DistanceStopIndex.GetValue, loSeries)
					' Y values are read in the same elevation unit as the axis title and must pair
					' one-to-one with the X points set just above.
					Dim lfElevation() As Single = loResult.TraceCropped.GetValues(leElevationUnit)
					loSeries.Y.CopyDataIn(lfElevation)
				Next loSelection

				ShowEventMarkers(loAnalysis.SelectedProfiles, aoChart)
				' SetupBasis draws into chart group 1, apart from the profile series in group 0.
				SetupBasis(aoChart)
				aoChart.ArrangeElements()
				aoChart.FormatAxisAnnotation(C1.Win.C1Chart.AxisIdEnum.X)
				aoChart.FormatAxisAnnotation(C1.Win.C1Chart.AxisIdEnum.Y)
			End If
			aoChart.ResumePainting()

		End Sub

		''' <summary>
		''' Draws one profile in detail: its trace, a start-to-stop segment on each of two band
		''' series for every valid lot, and a red scallop for each defect that passes the scallop
		''' view filter.
		''' </summary>
		Public Shared Sub DrawDefectiveChart(aoChart As ChartEx, aoSelection As Common.SelectedProfile, ByVal abPrinting As Boolean)
			Dim loTemplate As ChartTemplate
			loTemplate = Utils.GetChartTemplate(abPrinting)
			Dim loAnalysis As Common.Analyses.PG.Analysis
			loAnalysis = DirectCast(Common.Application.Project.Analyses(Common.AnalysisType.eAnalysisType.PG), Common.Analyses.PG.Analysis)
			Dim leDistanceUnit As LORDATIX.eUnit
			' Scallop end positions computed below use this unit, so it matches the plotted X
			' axis: the milepost unit in milepost mode and the distance unit otherwise.
			If Common.Application.Project.UsingMileposts.GetValue Then
				leDistanceUnit = Common.Application.Project.MilepostUnit
			Else
				leDistanceUnit = Common.Application.Project.DistanceUnit
			End If
			Dim leElevationUnit As LORDATIX.eUnit = Common.Application.Project.ElevationUnit
			aoChart.SuspendPainting()
			aoChart.Initialize(True, loTemplate)
			If loAnalysis.Analyzed Then
				aoChart.Legend.Visible = True

				Dim loExpanded As Common.ExpandedSelection = aoSelection.Expand(loAnalysis.FilesReadOnly)
				Dim loResult As Common.Analyses.PG.Result = loAnalysis.Results(aoSelection.Key)

				aoChart.ChartArea.AxisX.Text = Common.Application.Project.LocationText
				aoChart.ChartArea.AxisY.Text = Languages.My.Resources.Strings.ProfilographResponse & LORDATIX.UnitConversion.Unit(leElevationUnit).ToString(LORDATIX.eUnitFormat.Symbol)

				Dim loSeries As C1.Win.C1Chart.ChartDataSeries
				loSeries = aoChart.AddSeriesWithStyle()
				loSeries.LineStyle.Color = Drawing.Color.DodgerBlue
				loSeries.Display = C1.Win.C1Chart.SeriesDisplayEnum.ExcludeHoles
				loSeries.Label = loExpanded.Title

				'Note that the loResult.TraceCropped reflects the current filtering.
				SetXYData(loExpanded.File, loExpanded.Section.StartIndex + loResult.DistanceStartIndex.GetValue, loExpanded.Section.StartIndex + loResult.DistanceStopIndex.GetValue, loSeries)
				' The X values just written by SetXYData are copied out as Double so that scallop
				' points can reuse them by trace index.
				Dim ldX() As Double = DirectCast(loSeries.X.CopyDataOut(), Double())
				Dim lfElevation() As Single = loResult.TraceCropped.GetValues(leElevationUnit)
				loSeries.Y.CopyDataIn(lfElevation)

				Dim lnUpperBBChart As C1.Win.C1Chart.ChartDataSeries = aoChart.ChartGroups.Group0.ChartData.SeriesList.AddNewSeries
				lnUpperBBChart.Display = C1.Win.C1Chart.SeriesDisplayEnum.ExcludeHoles
				lnUpperBBChart.LegendEntry = False
				' Each lot uses two points, start and stop, which draw one segment, and the length
				' is sized for every entry in LotStats.
				lnUpperBBChart.PointData.Length = 2 * loResult.LotStats.Count
				lnUpperBBChart.LineStyle.Color = Drawing.Color.Black
				lnUpperBBChart.LineStyle.Pattern = C1.Win.C1Chart.LinePatternEnum.Solid
				lnUpperBBChart.LineStyle.Thickness = 1
				lnUpperBBChart.SymbolStyle.Shape = C1.Win.C1Chart.SymbolShapeEnum.None

				Dim lnLowerBBChart As C1.Win.C1Chart.ChartDataSeries = aoChart.ChartGroups.Group0.ChartData.SeriesList.AddNewSeries
				lnLowerBBChart.Display = C1.Win.C1Chart.SeriesDisplayEnum.ExcludeHoles
				lnLowerBBChart.LegendEntry = False
				lnLowerBBChart.PointData.Length = 2 * loResult.LotStats.Count
				lnLowerBBChart.LineStyle.Color = Drawing.Color.Black
				lnLowerBBChart.LineStyle.Pattern = C1.Win.C1Chart.LinePatternEnum.Solid
				lnLowerBBChart.LineStyle.Thickness = 1
				lnLowerBBChart.SymbolStyle.Shape = C1.Win.C1Chart.SymbolShapeEnum.None

				' lnIndex advances only for valid lots, so valid lots fill consecutive point
				' pairs.
				Dim lnIndex As Integer = 0
				For Each loLotStat As Common.Analyses.PG.LotStat In loResult.LotStats
					If loLotStat.Valid.GetValue Then
						' Lot indexes are file-based, so subtracting the section start and the
						' result's distance start gives the series point; for example, lot start
						' 150, section start 100 and distance start 20 give point 30.
						lnUpperBBChart.X(2 * lnIndex) = loSeries.X(loLotStat.StartIndex.GetValue - loExpanded.Section.StartIndex - loResult.DistanceStartIndex.GetValue)
						lnUpperBBChart.Y(2 * lnIndex) = loLotStat.LowerBBStart.GetValue(leElevationUnit)
						lnUpperBBChart.X(1 + 2 * lnIndex) = loSeries.X(loLotStat.StopIndex.GetValue - loExpanded.Section.StartIndex - loResult.DistanceStartIndex.GetValue)
						lnUpperBBChart.Y(1 + 2 * lnIndex) = loLotStat.LowerBBStop.GetValue(leElevationUnit)

						lnLowerBBChart.X(2 * lnIndex) = loSeries.X(loLotStat.StartIndex.GetValue - loExpanded.Section.StartIndex - loResult.DistanceStartIndex.GetValue)
						lnLowerBBChart.Y(2 * lnIndex) = loLotStat.UpperBBStart.GetValue(leElevationUnit)
						lnLowerBBChart.X(1 + 2 * lnIndex) = loSeries.X(loLotStat.StopIndex.GetValue - loExpanded.Section.StartIndex - loResult.DistanceStartIndex.GetValue)
						lnLowerBBChart.Y(1 + 2 * lnIndex) = loLotStat.UpperBBStop.GetValue(leElevationUnit)

						lnIndex += 1
					End If
				Next
				' lfProjectX is the position at the section start, the origin for the defect
				' StartX and StopX offsets used for the scallop end points.
				Dim lfProjectX As Single
				If Common.Application.Project.UsingMileposts.GetValue Then
					lfProjectX = CSng(loExpanded.File.Mileposts.GetValue(loExpanded.Section.StartIndex, leDistanceUnit))
				Else
					lfProjectX = CSng(loExpanded.File.Distance.GetValue(loExpanded.Section.StartIndex, leDistanceUnit))
				End If
				'Draw the scallops
				For Each loDefect As Common.Analyses.PG.DefectStat In loResult.DefectStats
					' AllDefects shows every scallop; otherwise the view type and the defect type
					' are compared by numeric enum value, so matching kinds in the two enums must
					' share values.
					If loAnalysis.ScallopsView.GetValue = Common.Analyses.PG.ScallopViewType.eScallopViewType.AllDefects OrElse CInt(loAnalysis.ScallopsView.GetValue) = CInt(loDefect.DefectType.GetValue) Then
						'Standard defect scallop
						loSeries = aoChart.ChartGroups.Group0.ChartData.SeriesList.AddNewSeries
						loSeries.Display = C1.Win.C1Chart.SeriesDisplayEnum.ExcludeHoles
						loSeries.LegendEntry = False
						' The length covers one point per trace sample from StartIndex to
						' StopIndex plus two end points; for example, start 25 and stop 28 give
						' 3+3=6 points.
						loSeries.PointData.Length = 3 + loDefect.StopIndex.GetValue - loDefect.StartIndex.GetValue
						loSeries.LineStyle.Color = System.Drawing.Color.Red
						loSeries.LineStyle.Pattern = C1.Win.C1Chart.LinePatternEnum.Solid
						loSeries.LineStyle.Thickness = 2
						loSeries.SymbolStyle.Shape = C1.Win.C1Chart.SymbolShapeEnum.None
						' In milepost mode the start offset is added when the profiler direction
						' is Decreasing and subtracted otherwise, and in distance mode it is
						' always added; the stop point below follows the same rule.
						If Common.Application.Project.UsingMileposts.GetValue Then
							If loExpanded.File.ProfilerDirection = LORDATIX.Profiles.eDirectionOfTravel.Decreasing Then
								loSeries.X(0) = lfProjectX + loDefect.StartX.GetValue(leDistanceUnit)
							Else
								loSeries.X(0) = lfProjectX - loDefect.StartX.GetValue(leDistanceUnit)
							End If
						Else
							loSeries.X(0) = lfProjectX + loDefect.StartX.GetValue(leDistanceUnit)
						End If
						loSeries.Y(0) = loDefect.StartY.GetValue(leElevationUnit)
						' Defect indexes are offset only by the result's distance start to index
						' ldX and lfElevation; with distance start 20, defect start 25 and index
						' 25, the loop reads element 5 and writes series point 1.
						For lnIndex = loDefect.StartIndex.GetValue To loDefect.StopIndex.GetValue
							loSeries.X(1 + lnIndex - loDefect.StartIndex.GetValue) = ldX(lnIndex - loResult.DistanceStartIndex.GetValue)
							loSeries.Y(1 + lnIndex - loDefect.StartIndex.GetValue) = lfElevation(lnIndex - loResult.DistanceStartIndex.GetValue)
						Next
						If Common.Application.Project.UsingMileposts.GetValue Then
							If loExpanded.File.ProfilerDirection = LORDATIX.Profiles.eDirectionOfTravel.Decreasing Then
								loSeries.X(loSeries.PointData.Length - 1) = lfProjectX + loDefect.StopX.GetValue(leDistanceUnit)
							Else
								loSeries.X(loSeries.PointData.Length - 1) = lfProjectX - loDefect.StopX.GetValue(leDistanceUnit)
							End If
						Else
							loSeries.X(loSeries.PointData.Length - 1) = lfProjectX + loDefect.StopX.GetValue(leDistanceUnit)
						End If
						loSeries.Y(loSeries.PointData.Length - 1) = loDefect.StopY.GetValue(leElevationUnit)
					End If
				Next

				' SetupBasis is not called here, so this chart has no basis crop lines.
				ShowEventMarkers(loAnalysis.SelectedProfiles, aoChart)
				aoChart.ArrangeElements()
				aoChart.FormatAxisAnnotation(C1.Win.C1Chart.AxisIdEnum.X)
				aoChart.FormatAxisAnnotation(C1.Win.C1Chart.AxisIdEnum.Y)
			End If

			aoChart.ResumePainting()

		End Sub

		''' <summary>
		''' Adds a red vertical line in chart group 1 at each cropped segment index of the basis
		''' selection, each running from Y=0 to Y=1 in that group.
		''' </summary>
		Private Shared Sub SetupBasis(aoChart As ChartEx)
			Dim loAnalysis As Common.Analyses.PG.Analysis
			loAnalysis = DirectCast(Common.Application.Project.Analyses(Common.AnalysisType.eAnalysisType.PG), Common.Analyses.PG.Analysis)

			aoChart.SuspendPainting()

			aoChart.ChartGroups.Group1.ChartType = C1.Win.C1Chart.Chart2DTypeEnum.XYPlot

			Dim loExpanded As Common.ExpandedSelection = loAnalysis.SelectedProfiles.BasisSelection.Expand(loAnalysis.FilesReadOnly)

			' Cropped segment indexes are counted from the section start, so the basis section
			' start is added before the file position is read.
			For Each lnIndex As Integer In loAnalysis.CroppedSegmentIndexes
				Dim loSeries As C1.Win.C1Chart.ChartDataSeries = aoChart.ChartGroups.Group1.ChartData.SeriesList.AddNewSeries
				loSeries.Display = C1.Win.C1Chart.SeriesDisplayEnum.ExcludeHoles
				loSeries.LegendEntry = False
				loSeries.PointData.Length = 2
				Dim lnProjectStartIndex As Integer = loExpanded.Section.StartIndex
				If Common.Application.Project.UsingMileposts.GetValue Then
					loSeries.X(0) = loExpanded.File.Mileposts.GetValue(lnIndex + lnProjectStartIndex, Common.Application.Project.MilepostUnit)
				Else
					loSeries.X(0) = loExpanded.File.Distance.GetValue(lnIndex + lnProjectStartIndex, Common.Application.Project.DistanceUnit)
				End If
				' Giving both points the same X makes the line vertical.
				loSeries.X(1) = loSeries.X(0)
				loSeries.Y(0) = 0
				loSeries.Y(1) = 1
				loSeries.LineStyle.Color = System.Drawing.Color.Red
				loSeries.LineStyle.Pattern = C1.Win.C1Chart.LinePatternEnum.Solid
				loSeries.LineStyle.Thickness = 2
				loSeries.SymbolStyle.Shape = C1.Win.C1Chart.SymbolShapeEnum.None
			Next

			aoChart.ResumePainting()
		End Sub
	End Class

End Namespace
