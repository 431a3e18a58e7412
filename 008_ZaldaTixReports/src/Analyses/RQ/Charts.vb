Imports LORDATIX.Properties
Imports ZaldaTix.Common
Imports ZaldaTix.Common.Analyses.RQ
Imports LORDATIX.UI.Win
Imports C1.Win.C1Chart
Imports LORDATIX


Namespace Analyses.RQ
    ''' <summary>
    ''' Draw for Reports.NET
    ''' </summary>
    ''' <remarks></remarks>
    Public NotInheritable Class Charts

        ''' <summary>
        ''' The constructor is private because the class has only shared members and is never
        ''' instantiated.
        ''' </summary>
        Private Sub New()
        End Sub
        ''' <summary>
        ''' For the continuous results
        ''' </summary>
        ''' <param name="aoChart"></param>
        ''' <param name="abPrinting"></param>
        ''' <remarks></remarks>
        Public Shared Sub DrawContinuousChart(ByVal aoChart As ChartEx, ByVal abPrinting As Boolean)
            ' These start at the opposite extremes so the first series always replaces them. With
            ' no continuous results they stay unchanged for the threshold line.
            Dim ldXMin As Double = Double.MaxValue
            Dim ldXMax As Double = Double.MinValue
            Dim lafYValues() As Single


            ''Get the PPF Chart template file
            Dim loChartTemplate As ChartTemplate = Utils.GetChartTemplate(abPrinting)

            ''Get the analysis class for which to draw
            Dim loAnalysis As Common.Analyses.RQ.Analysis = CType(Common.Workspace.Project.Analyses(eAnalysisType.RideQuality), Common.Analyses.RQ.Analysis)

            ''Suspend the drawing of the chart until all is loaded
            aoChart.SuspendPainting()

            ''If the analysis has been Analyzed then draw it
            If loAnalysis.Analyzed Then

                ''Initialize starts from the loaded ppf file (from resources)
                aoChart.Initialize(True, loChartTemplate)

                ''Set the legend visible. The location should be saved in the ppf
                aoChart.Legend.Visible = True

                ''Set the chart y label to include RQ Index Name			
                aoChart.ChartArea.AxisX.Text = Common.Workspace.Project.LocationText

                ''The leftmost point of the axis is zero, in terms of location (dmi)
                aoChart.ChartArea.AxisY.Min = 0

                If loAnalysis.RQIndex.GetValue() = RideQualityIndex.RN Then
                    aoChart.ChartArea.AxisY.Text = Languages.Strings.RNDeficiency
                    ' Ride number deficiency uses a fixed 0 to 5 scale, reversed so 0 is at the
                    ' top and larger deficiencies plot lower.
                    aoChart.ChartArea.AxisY.Max = 5
                    aoChart.ChartArea.AxisY.Reversed = True
                Else
                    ' The short unit text is appended straight after the index name, with no
                    ' separator added here.
                    aoChart.ChartArea.AxisY.Text = loAnalysis.RQIndex.ToString & _
                       loAnalysis.CurrentRQIndex.ContinuousThreshold.Unit.ToString(Units.UnitFormat.ShortNameSpaceAndParantheses)
                End If

                Dim loRQIThresholdUnit As Units.eUnit
                ' Without threshold units, None makes the values at 91 come out unconverted.
                If loAnalysis.CurrentRQIndex.ContinuousThreshold.HasUnits Then
                    loRQIThresholdUnit = loAnalysis.CurrentRQIndex.ContinuousThreshold.Unit.ID
                Else
                    loRQIThresholdUnit = Units.eUnit.None
                End If

                ''For each profile selected for summary
                For Each loKVP As KeyValuePair(Of String, Common.Analyses.RQ.ResultsContinuous) In loAnalysis.CurrentRQIndex.ResultsContinuous
                    ''Get the expanded selection given the key for the profile
                    Dim loExpSelection As ExpandedSelection = loAnalysis.SelectedProfiles(loKVP.Key).Expand(loAnalysis.FilesReadOnly)

                    ''Add a series and add the label (name) and from which properties
                    Dim loSeries As ChartDataSeries = aoChart.AddSeriesWithStyle(loKVP.Key)
                    loSeries.Label = loExpSelection.Title

                    ''(last thing loaded) For each radius calculated, populate the data series
                    Dim ldDists() As Double = Utils.GetLocations(loExpSelection.File, loKVP.Value.UncroppedStartIndex.GetValue, loKVP.Value.UncroppedStopIndex.GetValue)
                    loSeries.X.CopyDataIn(ldDists)
                    ' The first and last locations are taken as the series extent. This relies on
                    ' each location array being non-empty and in ascending order.
                    ldXMin = System.Math.Min(ldXMin, ldDists(0))
                    ldXMax = System.Math.Max(ldXMax, ldDists(ldDists.Length - 1))

                    ''Copy the values to be graphed, converting units if necessary
                    If loRQIThresholdUnit = Units.eUnit.None Then
                        lafYValues = loKVP.Value.OutputCropped.GetValues()
                    Else
                        ' Values are converted to the continuous threshold's unit, so the series
                        ' and the red threshold line at 115 share one scale.
                        lafYValues = loKVP.Value.OutputCropped.GetValues(loRQIThresholdUnit)
                    End If

                    ''Remove leave outs
                    Utils.RemoveLeaveOuts(lafYValues, loKVP.Value.LeaveOutStatusCropped.GetValues)

                    ''Copy the normalized values to the data series
                    loSeries.Y.CopyDataIn(lafYValues)

                Next loKVP

                ''Add a threshold line
                Dim loThresholdSeries As ChartDataSeries = aoChart.ChartGroups.Group0.ChartData.SeriesList.AddNewSeries
                loThresholdSeries.LegendEntry = False
                loThresholdSeries.LineStyle.Color = System.Drawing.Color.Red
                loThresholdSeries.LineStyle.Pattern = C1.Win.C1Chart.LinePatternEnum.Solid
                loThresholdSeries.LineStyle.Thickness = 2
                loThresholdSeries.SymbolStyle.Shape = SymbolShapeEnum.None

                ''Set the length and locations of that series on the chart
                loThresholdSeries.PointData.Length = 2
                loThresholdSeries.X(0) = ldXMin
                ' Both points use the same threshold, so the line is flat from the smallest to the
                ' largest location across all profiles.
                loThresholdSeries.Y(0) = loAnalysis.CurrentRQIndex.ContinuousThreshold.GetValue
                loThresholdSeries.X(1) = ldXMax
                loThresholdSeries.Y(1) = loAnalysis.CurrentRQIndex.ContinuousThreshold.GetValue

                ' Event markers are added after all data series and before the elements are
                ' arranged.
                Utils.ShowEventMarkers(loAnalysis.SelectedProfiles, aoChart)

                ''Set this chart's auto range to designated values (5+ scaling)
                aoChart.ArrangeElements()
                ' Axis annotation is formatted after ArrangeElements, once the final axis ranges
                ' are set.
                aoChart.FormatAxisAnnotation(AxisIdEnum.X)
                aoChart.FormatAxisAnnotation(AxisIdEnum.Y)

            End If

            ''Allow the chart to draw
            aoChart.ResumePainting()

        End Sub
        ''' <summary>
        ''' Draw the fixed data for Reports.NET
        ''' </summary>
        ''' <param name="aoChart"></param>
        ''' <param name="asFileKey"></param>
        ''' <param name="abPrinting"></param>
        ''' <remarks></remarks>
        Public Shared Sub DrawFixed(ByVal aoChart As ChartEx, ByVal asFileKey As String, ByVal abPrinting As Boolean)
            ''Get the PPF Chart template file
            Dim loChartTemplate As ChartTemplate = Utils.GetChartTemplate(abPrinting)

            ''Get the analysis class for which to draw
            Dim loAnalysis As Common.Analyses.RQ.Analysis = CType(Common.Workspace.Project.Analyses(eAnalysisType.RideQuality), Common.Analyses.RQ.Analysis)

            ''Suspend the drawing of the chart until all is loaded
            aoChart.SuspendPainting()

            ''Initialize starts from the loaded ppf file (from resources)
            aoChart.Initialize(True, loChartTemplate)

            ''Set the legend visible. The location should be saved in the ppf			
            aoChart.Legend.Visible = True

            ' Fixed interval values are drawn as steps, so each value holds flat from one interval
            ' start to the next.
            aoChart.ChartGroups.Group0.ChartType = Chart2DTypeEnum.Step
            aoChart.ChartGroups.Group1.ChartType = Chart2DTypeEnum.XYPlot

            ''Set the chart y label to include RQ Index Name
            aoChart.ChartArea.AxisX.Text = Common.Workspace.Project.LocationText

            Select Case loAnalysis.RQIndex.GetValue()
                Case RideQualityIndex.HRI
                    aoChart.ChartArea.AxisY.Text = RQIndexType.ToString(RideQualityIndex.HRI)
                Case RideQualityIndex.IRI
                    aoChart.ChartArea.AxisY.Text = Languages.Strings.AnalysisRideQuality
                Case RideQualityIndex.MRI
                    aoChart.ChartArea.AxisY.Text = RQIndexType.ToString(RideQualityIndex.MRI)
                Case RideQualityIndex.HRIandIRI
                    aoChart.ChartArea.AxisY.Text = RQIndexType.ToString(RideQualityIndex.HRIandIRI)
                Case RideQualityIndex.RN
                    aoChart.ChartArea.AxisY.Text = RQIndexType.ToString(RideQualityIndex.RN)
            End Select
            aoChart.ChartArea.AxisY.Min = 0
            ' The unit suffix is appended to whichever index name the Select set. An index with no
            ' matching Case keeps the template's axis text with the unit added.
            aoChart.ChartArea.AxisY.Text &= loAnalysis.CurrentRQIndex.FixedThreshold.Unit.ToString(Units.UnitFormat.ShortNameSpaceAndParantheses)

            ''If the analysis has been Analyzed then draw it
            If loAnalysis.Analyzed Then

                ''Get the fixed results table for reports
                Dim loResultsTable As Data.DataTable = Tables.FixedResultsForChart(loAnalysis, asFileKey)
                Dim loSeries As ChartDataSeries
                Dim liRow As Integer


                ''For each state to export
                For liCol As Integer = 3 To loResultsTable.Columns.Count - 2

                    ''Add a series and add the label (name) and from which properties
                    loSeries = aoChart.AddSeriesWithStyle()
                    loSeries.Label = loResultsTable.Columns(liCol).Caption
                    loSeries.LineStyle.Thickness = 2

                    ''(last thing loaded) For each radius calculated, populate the data series
                    ''Extend the end to look better (with the distance)
                    loSeries.PointData.Length = loResultsTable.Rows.Count + 1
                    For liRow = 0 To loResultsTable.Rows.Count - 1
                        Dim loDataRow As Data.DataRow = loResultsTable.Rows(liRow)
                        loSeries.X(liRow) = CDbl(loDataRow.Item(0))
                        If loDataRow.IsNull(liCol) Then
                            ' NaN leaves a gap in the step line where an interval has no value,
                            ' instead of drawing it at zero.
                            loSeries.Y(liRow) = Single.NaN
                        Else
                            loSeries.Y(liRow) = CDbl(loDataRow.Item(liCol))
                        End If
                    Next liRow

                    ' The For loop leaves liRow at Rows.Count, so step back to the last row. The
                    ' table must have at least one row here, or Rows(-1) is read.
                    liRow -= 1
                    ' The extra point takes the end location (column 1) of the last row and
                    ' repeats its value, so the last step spans its whole interval. For example,
                    ' rows starting at 0, 100 and 200 and ending at 300 give X = 0, 100, 200, 300.
                    loSeries.X(liRow + 1) = CDbl(loResultsTable.Rows(liRow).Item(1))
                    If loResultsTable.Rows(liRow).IsNull(liCol) Then
                        loSeries.Y(liRow + 1) = Single.NaN
                    Else
                        loSeries.Y(liRow + 1) = CDbl(loResultsTable.Rows(liRow).Item(liCol))
                    End If


                Next liCol

                ''Add a threshold line
                Dim loThresholdSeries As ChartDataSeries = aoChart.ChartGroups.Group0.ChartData.SeriesList.AddNewSeries
                loThresholdSeries.LegendEntry = False
                loThresholdSeries.LineStyle.Color = System.Drawing.Color.Red
                loThresholdSeries.LineStyle.Pattern = C1.Win.C1Chart.LinePatternEnum.Solid
                ' The threshold series is in Group0 and so is drawn as a step too. With two equal
                ' Y values it still shows as one flat line.
                loThresholdSeries.LineStyle.Thickness = 3
                loThresholdSeries.SymbolStyle.Shape = SymbolShapeEnum.None

                ''Set the length and locations of that series on the chart
                loThresholdSeries.PointData.Length = 2
                ' The extent is read after all series are filled, so the threshold spans the
                ' extended end points too. Moving this above the loop would shorten the line.
                loThresholdSeries.X(0) = Utils.FindChartMinX(aoChart.ChartGroups.Group0.ChartData)
                loThresholdSeries.Y(0) = loAnalysis.CurrentRQIndex.FixedThreshold.GetValue
                loThresholdSeries.X(1) = Utils.FindChartMaxX(aoChart.ChartGroups.Group0.ChartData)
                loThresholdSeries.Y(1) = loAnalysis.CurrentRQIndex.FixedThreshold.GetValue

                ''Set this chart's auto range to designated values (5+ scaling)
                aoChart.ArrangeElements()
                aoChart.FormatAxisAnnotation(AxisIdEnum.X)
                aoChart.FormatAxisAnnotation(AxisIdEnum.Y)
            End If

            ''Allow the chart to draw
            aoChart.ResumePainting()

        End Sub


        ''' <summary>
        ''' Draw the Fixed RN data; normally it would be done with the other one, but
        ''' the differences compared to the fixed that is drawn separately could be done
        ''' with a few tweaks.  This should have the layout of the RNDI chart in the program. 
        ''' </summary>
        ''' <param name="aoChart"></param>
        ''' <param name="asSelectionKey"></param>
        ''' <param name="abPrinting"></param>
        ''' <remarks></remarks>
        Public Shared Sub DrawFixedRN(ByVal aoChart As ChartEx, ByVal asSelectionKey As String, ByVal abPrinting As Boolean)
            ''Get the PPF Chart template file
            Dim loChartTemplate As ChartTemplate = Utils.GetChartTemplate(abPrinting)

            ''Get the analysis class for which to draw
            Dim loAnalysis As Common.Analyses.RQ.Analysis = CType(Common.Workspace.Project.Analyses(eAnalysisType.RideQuality), Common.Analyses.RQ.Analysis)

            ''Suspend the drawing of the chart until all is loaded
            aoChart.SuspendPainting()

            ''Initialize starts from the loaded ppf file (from resources)
            aoChart.Initialize(True, loChartTemplate)

            ''Set the legend visible. The location should be saved in the ppf			
            aoChart.Legend.Visible = True

            aoChart.ChartGroups.Group0.ChartType = Chart2DTypeEnum.Step
            aoChart.ChartGroups.Group1.ChartType = Chart2DTypeEnum.XYPlot

            ''Set the chart y label to include RQ Index Name
            aoChart.ChartArea.AxisX.Text = Common.Workspace.Project.LocationText
            ' AxisY2 must keep the same 0 to 5 range as AxisY, or the mirrored threshold in Group1
            ' no longer lines up with the reversed deficiency values.
            aoChart.ChartArea.AxisY2.Min = 0
            aoChart.ChartArea.AxisY2.Max = 5
            aoChart.ChartArea.AxisY.Min = 0
            aoChart.ChartArea.AxisY.Max = 5
            aoChart.ChartArea.AxisY.Text = Languages.Strings.RNDeficiency
            aoChart.ChartArea.AxisY.Reversed = True


            ''If the analysis has been Analyzed then draw it
            If loAnalysis.Analyzed Then

                ''Get the fixed results table for reports
                Dim loResultsTable As Data.DataTable = Tables.FixedResultsForChart(loAnalysis, asSelectionKey)
                Dim loSeries As ChartDataSeries
                Dim liRow As Integer

                ''Add a series and add the label (name) and from which properties
                loSeries = aoChart.AddSeriesWithStyle()
                ' Only column 3 is plotted for the RN chart, as a single series.
                loSeries.Label = loResultsTable.Columns(3).Caption
                loSeries.LineStyle.Thickness = 2
                ''(last thing loaded) For each radius calculated, populate the data series
                ''Extend the end to look better (with the distance)
                loSeries.PointData.Length = loResultsTable.Rows.Count + 1
                For liRow = 0 To loResultsTable.Rows.Count - 1
                    Dim loDataRow As Data.DataRow = loResultsTable.Rows(liRow)
                    loSeries.X(liRow) = CDbl(loDataRow.Item(0))
                    If loDataRow.IsNull(3) Then
                        loSeries.Y(liRow) = Single.NaN
                    Else
                        loSeries.Y(liRow) = CDbl(loDataRow.Item(3))
                    End If
                Next liRow

                liRow -= 1
                ' This is the same end extension as in DrawFixed. It needs at least one row in the
                ' table.
                loSeries.X(liRow + 1) = CDbl(loResultsTable.Rows(liRow).Item(1))
                If loResultsTable.Rows(liRow).IsNull(3) Then
                    loSeries.Y(liRow + 1) = Single.NaN
                Else
                    loSeries.Y(liRow + 1) = CDbl(loResultsTable.Rows(liRow).Item(3))
                End If


                ''Add a threshold line
                Dim loThresholdSeries As ChartDataSeries = aoChart.ChartGroups.Group1.ChartData.SeriesList.AddNewSeries
                loThresholdSeries.LegendEntry = False
                loThresholdSeries.LineStyle.Color = System.Drawing.Color.Red
                loThresholdSeries.LineStyle.Pattern = C1.Win.C1Chart.LinePatternEnum.Solid
                loThresholdSeries.LineStyle.Thickness = 3
                loThresholdSeries.SymbolStyle.Shape = SymbolShapeEnum.None

                ''Set the length and locations of that series on the chart
                loThresholdSeries.PointData.Length = 2
                loThresholdSeries.X(0) = Utils.FindChartMinX(aoChart.ChartGroups.Group0.ChartData)
                ' This line is in Group1, which plots against AxisY2. AxisY2 runs 0 to 5 and is
                ' not reversed, while AxisY is reversed. Drawing 5 minus the threshold puts the
                ' line at the same height as the threshold on the reversed scale. For example, a
                ' threshold of 1.5 is drawn at 3.5.
                loThresholdSeries.Y(0) = 5 - loAnalysis.CurrentRQIndex.FixedThreshold.GetValue
                loThresholdSeries.X(1) = Utils.FindChartMaxX(aoChart.ChartGroups.Group0.ChartData)
                loThresholdSeries.Y(1) = 5 - loAnalysis.CurrentRQIndex.FixedThreshold.GetValue

                ''Set this chart's auto range to designated values (5+ scaling)
                aoChart.ArrangeElements()
                aoChart.FormatAxisAnnotation(AxisIdEnum.X)
                aoChart.FormatAxisAnnotation(AxisIdEnum.Y)
            End If

            ''Allow the chart to draw
            aoChart.ResumePainting()

        End Sub


    End Class
End Namespace
