' Draws the ride-quality charts for the project's RQ analysis onto a ChartEx control: a continuous
' profile chart, a fixed-interval step chart, and a fixed-interval step chart for the RN index on
' a reversed 0 to 5 scale. Each routine fetches the RQ analysis from the current project, picks a
' template for screen or printing, suspends painting and initializes the chart. When the analysis
' has results, it adds the result series and then a red two-point threshold line. The threshold
' line reads the X range of the data already in the chart, so it must come after the result
' series. Painting is resumed last.
Imports C1.Win.C1Chart
Imports ZaldaTix.Common
Imports ZaldaTix.Common.Analyses.RQ
Imports ZaldaTix.Win.Utils
Imports ZaldaTix.Common.Analyses
Imports LORDATIX.UI.Win
Imports LORDATIX
Imports System.Drawing

Namespace RQ

    ''' <summary>
    ''' Groups shared routines that each rebuild a whole chart from the project's RQ analysis state;
    ''' callers pass the chart and whether it is being printed.
    ''' </summary>
    Public NotInheritable Class Charts

#Region "Constructors"

        ''' <summary>
        ''' Private so the class is never instantiated; all its members are shared.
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
        ''' 03/01/2010    Created
        ''' 10/16/2014    Add left outs to output for SDI.
        ''' 01/24/2017    Added Printing Support
        ''' 04/08/2019    Added Leaveouts to all output types
        ''' </history>
        Public Shared Sub DrawContinuousChart(ByVal aoChart As ChartEx, abPrinting As Boolean)

            ' The template depends only on the printing flag and is handed to Initialize.
            Dim loTemplate As ChartTemplate = GetChartTemplate(abPrinting)
            ' The project's RQ entry is looked up by type and cast; CType throws if that entry is
            ' not an RQ Analysis.
            Dim loAnalysis As ZaldaTix.Common.Analyses.RQ.Analysis = CType(ZaldaTix.Common.Application.Project.Analyses(AnalysisType.eAnalysisType.RQ), ZaldaTix.Common.Analyses.RQ.Analysis)

            ' Painting stays suspended through the whole rebuild and is resumed at the end of the
            ' method, so the chart is not repainted part-way through.
            aoChart.SuspendPainting()

            ' Without results, Initialize is never called here, so this method changes nothing on
            ' the chart except the suspend and resume calls.
            If loAnalysis.Analyzed Then

                aoChart.Initialize(True, loTemplate)
                aoChart.Legend.Visible = True
                aoChart.ChartArea.AxisX.Text = ZaldaTix.Common.Application.Project.LocationText
                aoChart.ChartArea.AxisY.Min = 0

                ' For RN, the Y axis is pinned to 0 to 5 and reversed under the deficiency
                ' caption. Other indexes get their name plus the continuous threshold's unit and
                ' keep only the minimum of 0.
                If loAnalysis.RQIndex.GetValue = RQIndexType.eRQType.RN Then
                    aoChart.ChartArea.AxisY.Text = My.Resources.Strings.RNDeficiency
                    aoChart.ChartArea.AxisY.Max = 5
                    aoChart.ChartArea.AxisY.Reversed = True
                Else
                    aoChart.ChartArea.AxisY.Text = loAnalysis.RQIndex.ToString + loAnalysis.CurrentRQIndex.ContinuousThreshold.Unit.ToString(eUnitFormat.eFString)
                End If

                ' One series is added per continuous result; the same key names the series and
                ' finds the matching selected profile.
                For Each lokvp As KeyValuePair(Of String, ResultsContinuous) In loAnalysis.CurrentRQIndex.ResultsContinuous
                    Dim loExpanded As ExpandedSelection = loAnalysis.SelectedProfiles(lokvp.Key).Expand(loAnalysis.FilesReadOnly)
                    Dim loSeries As ChartDataSeries = aoChart.AddSeriesWithStyle(lokvp.Key)
                    loSeries.Label = loExpanded.Title

                    ' Passes the profile's file and this result's uncropped start and stop indices
                    ' before the Y values are filled from the cropped output.
                    AddChartSeries(loExpanded.File, lokvp.Value.UncroppedStartIndex.GetValue, lokvp.Value.UncroppedStopIndex.GetValue, loSeries)

                    ' The cropped output array goes to AddLeaveouts with the cropped leave-out
                    ' status; since an array is a reference type, any element it changes is what
                    ' CopyDataIn receives next.
                    Dim loData As Single() = lokvp.Value.OutputCropped.GetValues()

                    AddLeaveouts(loData, lokvp.Value.LeaveOutStatusCropped.GetValues)

                    loSeries.Y.CopyDataIn(CObj(loData))
                Next

                ' Draw Threshold line (a series with 2 points, in red)
                Dim loThresholdLine As ChartDataSeries
                ' Added straight to Group0's series list rather than through AddSeriesWithStyle,
                ' so its red solid style is set here and it is kept out of the legend.
                loThresholdLine = aoChart.ChartGroups.Group0.ChartData.SeriesList.AddNewSeries
                loThresholdLine.Display = SeriesDisplayEnum.ExcludeHoles
                loThresholdLine.LegendEntry = False
                loThresholdLine.LineStyle.Color = Color.Red
                loThresholdLine.LineStyle.Pattern = LinePatternEnum.Solid
                loThresholdLine.LineStyle.Thickness = 2
                loThresholdLine.SymbolStyle.Shape = SymbolShapeEnum.None
                loThresholdLine.PointData.Length = 2
                ' MinX and MaxX come from the series already in Group0, which is why the line is
                ' built after the loop; both points share the threshold value, giving a horizontal
                ' line across the data.
                loThresholdLine.X(0) = aoChart.ChartGroups.Group0.ChartData.MinX
                loThresholdLine.Y(0) = loAnalysis.CurrentRQIndex.ContinuousThreshold.GetValue
                loThresholdLine.X(1) = aoChart.ChartGroups.Group0.ChartData.MaxX
                loThresholdLine.Y(1) = loAnalysis.CurrentRQIndex.ContinuousThreshold.GetValue

                ' Plot Event markers
                ShowEventMarkers(loAnalysis.SelectedProfiles, aoChart)

                ' Auto scale Y axis (on the left)
                aoChart.ArrangeElements()

                ' Both axes are formatted once every series, the threshold line and the event
                ' markers are in place.
                aoChart.FormatAxisAnnotation(AxisIdEnum.X)
                aoChart.FormatAxisAnnotation(AxisIdEnum.Y)
            End If

            ' Reached whether or not the analysis had results, so the SuspendPainting above is
            ' always matched.
            aoChart.ResumePainting()

        End Sub

        ''' <summary>
        ''' Draws a chart showing the fixed results.
        ''' </summary>
        ''' <param name="aoChart">The chart.</param>
        ''' <param name="asFileKey">Filter the output result to only show this file.</param>
        ''' <history>
        ''' 03/10/2008    Created
        ''' 03/01/2010    RQ Recoded as separate analysis.
        ''' </history>
        Public Shared Sub DrawFixed(ByVal aoChart As ChartEx, ByVal asFileKey As String, abPrinting As Boolean)

            Dim lnRowIter As Integer
            Dim loTemplate As ChartTemplate = GetChartTemplate(abPrinting)
            Dim loAnalysis As ZaldaTix.Common.Analyses.RQ.Analysis = CType(ZaldaTix.Common.Application.Project.Analyses(AnalysisType.eAnalysisType.RQ), ZaldaTix.Common.Analyses.RQ.Analysis)

            aoChart.SuspendPainting()
            ' Unlike the continuous chart, the fixed chart is initialized and its axes labelled
            ' even without results, so an unanalyzed project still gets an empty labelled chart.
            aoChart.Initialize(True, loTemplate)
            aoChart.Legend.Visible = True

            ' Group0 draws as steps, so each row's value holds flat from its start location until
            ' the next point; Group1 is set to a plain XY plot.
            aoChart.ChartGroups.Group0.ChartType = Chart2DTypeEnum.Step
            aoChart.ChartGroups.Group1.ChartType = Chart2DTypeEnum.XYPlot
            aoChart.ChartArea.AxisX.Text = ZaldaTix.Common.Application.Project.LocationText
            ' Ra and Ride_Number share the ride-quality caption. An index not listed leaves the
            ' current Y text unchanged, and the fixed threshold's unit is appended in every case.
            Select Case loAnalysis.RQIndex.GetValue
                Case RQIndexType.eRQType.IRI
                    aoChart.ChartArea.AxisY.Text = RQIndexType.ToString(RQIndexType.eRQType.IRI)
                Case RQIndexType.eRQType.Ra, RQIndexType.eRQType.Ride_Number
                    aoChart.ChartArea.AxisY.Text = My.Resources.Strings.AnalysisRideQuality
                Case RQIndexType.eRQType.RN_Legacy
                    aoChart.ChartArea.AxisY.Text = RQIndexType.ToString(RQIndexType.eRQType.RN_Legacy)
                Case RQIndexType.eRQType.MRI
                    aoChart.ChartArea.AxisY.Text = RQIndexType.ToString(RQIndexType.eRQType.MRI)
                Case RQIndexType.eRQType.RN
                    aoChart.ChartArea.AxisY.Text = RQIndexType.ToString(RQIndexType.eRQType.RN)
            End Select
            aoChart.ChartArea.AxisY.Min = 0
            aoChart.ChartArea.AxisY.Text = aoChart.ChartArea.AxisY.Text + loAnalysis.CurrentRQIndex.FixedThreshold.Unit.ToString(eUnitFormat.eFString)

            If loAnalysis.Analyzed Then

                ' Column 0 gives each row's start location, column 1 its end location, and the
                ' columns from 3 to the one before last hold the plotted values; rows are limited
                ' to asFileKey.
                Dim loDataTable As DataTable = ZaldaTix.Common.Analyses.RQ.Tables.FixedResultsForChart(loAnalysis, asFileKey)

                ' Example: a table with 7 columns plots columns 3, 4 and 5, while column 2 and the
                ' last column are never plotted. With 4 or fewer columns, nothing is plotted.
                For lnColIter As Integer = 3 To loDataTable.Columns.Count - 2
                    Dim loSeries As ChartDataSeries
                    loSeries = aoChart.AddSeriesWithStyle()
                    loSeries.Label = loDataTable.Columns(lnColIter).Caption
                    loSeries.LineStyle.Thickness = 2
                    ' One point per row plus a closing point, so 4 rows give 5 points and the last
                    ' row's step reaches its end location.
                    loSeries.PointData.Length = loDataTable.Rows.Count + 1
                    For lnRowIter = 0 To loDataTable.Rows.Count - 1
                        loSeries.X(lnRowIter) = CDbl(loDataTable.Rows(lnRowIter)(0))
                        ' A null result is written as Single.MaxValue rather than zero, keeping a
                        ' missing value distinct from a real reading of zero.
                        If loDataTable.Rows(lnRowIter).IsNull(lnColIter) Then
                            loSeries.Y(lnRowIter) = Single.MaxValue
                        Else
                            loSeries.Y(lnRowIter) = CDbl(loDataTable.Rows(lnRowIter)(lnColIter))
                        End If
                    Next
                    ' After the For loop the counter equals Rows.Count. With 4 rows it is 4, so it
                    ' becomes 3, the last row, and the closing point goes to index 4 with the same
                    ' Y. With no rows there is no last row, so the closing point is skipped.
                    If loDataTable.Rows.Count > 0 Then
                        lnRowIter = lnRowIter - 1
                        ' The closing point takes the last row's end location from column 1 and
                        ' repeats that row's value, so the final step has width.
                        loSeries.X(lnRowIter + 1) = CDbl(loDataTable.Rows(lnRowIter)(1))
                        If loDataTable.Rows(lnRowIter).IsNull(lnColIter) Then
                            loSeries.Y(lnRowIter + 1) = Single.MaxValue
                        Else
                            loSeries.Y(lnRowIter + 1) = CDbl(loDataTable.Rows(lnRowIter)(lnColIter))
                        End If
                    End If
                Next

                ' Draw Threshold line (a series with 2 points, in red)
                Dim loThresholdLine As ChartDataSeries
                ' Drawn in Group0 with the step series, one unit thicker than in the continuous
                ' chart, and spanning their X range including the closing points.
                loThresholdLine = aoChart.ChartGroups.Group0.ChartData.SeriesList.AddNewSeries
                loThresholdLine.Display = SeriesDisplayEnum.ExcludeHoles
                loThresholdLine.LegendEntry = False
                loThresholdLine.LineStyle.Color = Color.Red
                loThresholdLine.LineStyle.Pattern = LinePatternEnum.Solid
                loThresholdLine.LineStyle.Thickness = 3
                loThresholdLine.SymbolStyle.Shape = SymbolShapeEnum.None
                loThresholdLine.PointData.Length = 2
                loThresholdLine.X(0) = aoChart.ChartGroups.Group0.ChartData.MinX
                loThresholdLine.Y(0) = loAnalysis.CurrentRQIndex.FixedThreshold.GetValue
                loThresholdLine.X(1) = aoChart.ChartGroups.Group0.ChartData.MaxX
                loThresholdLine.Y(1) = loAnalysis.CurrentRQIndex.FixedThreshold.GetValue

                ' Auto scale Y axis (on the left)
                aoChart.ArrangeElements()

                aoChart.FormatAxisAnnotation(AxisIdEnum.X)
                aoChart.FormatAxisAnnotation(AxisIdEnum.Y)

            End If

            aoChart.ResumePainting()

        End Sub

        ''' <summary>
        ''' Draws a chart showing the fixed results.
        ''' </summary>
        ''' <param name="aoChart">The chart.</param>
        ''' <param name="asSelectionKey">Filter the output result to only show this file.</param>
        ''' <history>
        ''' 02/17/2016    Created
        ''' 01/24/2017    Added Printing Support
        ''' </history>
        Public Shared Sub DrawFixedRN(ByVal aoChart As ChartEx, ByVal asSelectionKey As String, abPrinting As Boolean)

            Dim lnRowIter As Integer
            Dim loTemplate As ChartTemplate = GetChartTemplate(abPrinting)
            Dim loAnalysis As ZaldaTix.Common.Analyses.RQ.Analysis = CType(ZaldaTix.Common.Application.Project.Analyses(AnalysisType.eAnalysisType.RQ), ZaldaTix.Common.Analyses.RQ.Analysis)

            aoChart.SuspendPainting()
            ' Initialized and laid out even without results, as in DrawFixed.
            aoChart.Initialize(True, loTemplate)
            aoChart.Legend.Visible = True

            aoChart.ChartGroups.Group0.ChartType = Chart2DTypeEnum.Step
            aoChart.ChartGroups.Group1.ChartType = Chart2DTypeEnum.XYPlot
            aoChart.ChartArea.AxisX.Text = ZaldaTix.Common.Application.Project.LocationText
            ' Both Y axes are pinned to 0 to 5; only the primary one is reversed and labelled as
            ' RN deficiency.
            aoChart.ChartArea.AxisY2.Min = 0
            aoChart.ChartArea.AxisY2.Max = 5
            aoChart.ChartArea.AxisY.Min = 0
            aoChart.ChartArea.AxisY.Max = 5
            aoChart.ChartArea.AxisY.Text = My.Resources.Strings.RNDeficiency
            aoChart.ChartArea.AxisY.Reversed = True

            If loAnalysis.Analyzed Then

                ' Same table source as DrawFixed, limited to the selection key, but only column 3
                ' is plotted, as a single step series.
                Dim loDataTable As DataTable = ZaldaTix.Common.Analyses.RQ.Tables.FixedResultsForChart(loAnalysis, asSelectionKey)

                Dim loSeries As ChartDataSeries
                loSeries = aoChart.AddSeriesWithStyle()
                loSeries.Label = loDataTable.Columns(3).Caption
                loSeries.LineStyle.Thickness = 2
                ' Rows.Count + 1 points allow the same closing point as DrawFixed; an empty table
                ' leaves a single unset point.
                loSeries.PointData.Length = loDataTable.Rows.Count + 1
                For lnRowIter = 0 To loDataTable.Rows.Count - 1
                    loSeries.X(lnRowIter) = CDbl(loDataTable.Rows(lnRowIter)(0))
                    If loDataTable.Rows(lnRowIter).IsNull(3) Then
                        loSeries.Y(lnRowIter) = Single.MaxValue
                    Else
                        loSeries.Y(lnRowIter) = CDbl(loDataTable.Rows(lnRowIter)(3))
                    End If
                Next
                ' The counter ends at Rows.Count, so this yields the last row index. An empty
                ' table has no last row, so the closing point is skipped.
                If loDataTable.Rows.Count > 0 Then
                    lnRowIter = lnRowIter - 1
                    loSeries.X(lnRowIter + 1) = CDbl(loDataTable.Rows(lnRowIter)(1))
                    If loDataTable.Rows(lnRowIter).IsNull(3) Then
                        loSeries.Y(lnRowIter + 1) = Single.MaxValue
                    Else
                        loSeries.Y(lnRowIter + 1) = CDbl(loDataTable.Rows(lnRowIter)(3))
                    End If
                End If

                ' Draw Threshold line (a series with 2 points, in red)
                Dim loThresholdLine As ChartDataSeries
                ' The line goes into Group1, the XY plot group, but takes its X range from Group0
                ' so it spans the step series.
                loThresholdLine = aoChart.ChartGroups.Group1.ChartData.SeriesList.AddNewSeries
                loThresholdLine.Display = SeriesDisplayEnum.ExcludeHoles
                loThresholdLine.LegendEntry = False
                loThresholdLine.LineStyle.Color = Color.Red
                loThresholdLine.LineStyle.Pattern = LinePatternEnum.Solid
                loThresholdLine.LineStyle.Thickness = 3
                loThresholdLine.SymbolStyle.Shape = SymbolShapeEnum.None
                loThresholdLine.PointData.Length = 2
                loThresholdLine.X(0) = aoChart.ChartGroups.Group0.ChartData.MinX
                ' The threshold is placed at 5 minus its value, so a fixed threshold of 3.5 draws
                ' at 1.5 on the 0 to 5 axes.
                loThresholdLine.Y(0) = 5 - loAnalysis.CurrentRQIndex.FixedThreshold.GetValue
                loThresholdLine.X(1) = aoChart.ChartGroups.Group0.ChartData.MaxX
                loThresholdLine.Y(1) = 5 - loAnalysis.CurrentRQIndex.FixedThreshold.GetValue

                ' Auto scale Y axis (on the left)
                aoChart.ArrangeElements()

                aoChart.FormatAxisAnnotation(AxisIdEnum.X)
                aoChart.FormatAxisAnnotation(AxisIdEnum.Y)

            End If

            ' Painting resumes whether or not results were drawn.
            aoChart.ResumePainting()

        End Sub

#End Region

    End Class

End Namespace
