' Shows the smoothness-assurance continuous results as a chart, an optional comparison chart,
' before/after-grinding grids and a route map, and exports the segments to KML/KMZ. UpdateData
' loads the analysis from the project, draws both charts and fills the grids, and DrawMap paints
' the segments on the map. While the control is shown, zoom and scroll on either chart are copied
' to the other, with zoomChanging guarding against the copy echoing back. Show and Hide subscribe
' and unsubscribe the continuous-chart and map events, so they must be called in pairs, and
' UpdateData must run before Show because DrawMap reads currentAnalysis.
Imports LORDATIX.ExtensionMethods
Imports Telerik.Windows.Controls.Map
Imports Telerik.Windows.Controls

Imports ZaldaTix.Common
Imports ZaldaTix.Common.Analyses.SAM
Imports ZaldaTix.Common.Analyses.RQ
Imports ZaldaTix.Win.Analyses.SAM

Namespace ZaldaTix.WinForms
''' <summary>
''' Used to view the results for Continuous Deviation of a <see cref="Analysis"/>
''' </summary>
Friend NotInheritable Class ucSAMContinuousResults
    Inherits IContentControl

    ''' <summary>
    ''' The comparison chart's handlers are wired through Handles, but the continuous chart's
    ''' handlers are only attached in Show, so chart syncing starts once the control is shown.
    ''' </summary>
    Friend Sub New()
        InitializeComponent()
        ucResultsContinuous.Initialize(True, False, False)
        ' Events are off while Sync is set so that chartComparison_SyncChanged exits at once and
        ' does not read the still-empty continuous chart's axes.
        EventsEnabled = False
        chartComparison.Sync = True
        EventsEnabled = True
    End Sub

    ''' <summary>
    ''' Re-entrancy guard: it is set while one chart's zoom or scroll is pushed to the other, so the
    ''' event that the target chart raises is ignored and does not loop back.
    ''' </summary>
    Private zoomChanging As Boolean
    Private currentAnalysis As Analysis
    Private Property SelectedContinuousType As eContinuousType
    Private Property ResultItemNumber As eSAMResultItemNumber

    ''' <summary>
    ''' Redraws the comparison chart onto a print chart, using the current analysis and result item.
    ''' </summary>
    Private Sub chartComparison_DrawChartForPrinting(ByVal chart As LORDATIX.UI.Win.ChartEx) Handles chartComparison.DrawChartForPrinting
        Charts.DrawComparison(chart, currentAnalysis, ResultItemNumber, True)
    End Sub

    ' Scrolling in ComparisonResults
    Private Sub chartComparison_ScrollXChanged(ByVal offset As Integer) Handles chartComparison.ScrollXChanged
        ' Scroll offsets are only copied while sync is on; an offset arriving during a guarded
        ' update is dropped.
        If Not Me.chartComparison.Sync Then Exit Sub
        ' ComparisonChart
        If zoomChanging Then Exit Sub
        ucResultsContinuous.chartContinuous.SetScrollX(offset)
    End Sub
    ''' <summary>
    ''' When sync is turned on, the comparison chart takes the continuous chart's current X range
    ''' and keeps its own Y range, so both charts line up at once.
    ''' </summary>
    Private Sub chartComparison_SyncChanged() Handles chartComparison.SyncChanged
        ' EventsEnabled is false while the constructor sets Sync, so nothing is copied then.
        If Not EventsEnabled Then Exit Sub
        If Not chartComparison.Sync Then Exit Sub
        zoomChanging = True
        ' ComparisonChart has sync enabled
        chartComparison.AddZoomLevel( _
                            ucResultsContinuous.chartContinuous.chart.ChartArea.AxisX.Min, _
                            ucResultsContinuous.chartContinuous.chart.ChartArea.AxisX.Max, _
                            chartComparison.chart.ChartArea.AxisY.Min, _
                            chartComparison.chart.ChartArea.AxisY.Max)
        zoomChanging = False
    End Sub
    ''' <summary>
    ''' Copies the comparison chart's new X range to the continuous chart and keeps the continuous
    ''' chart's own Y range, because the two charts plot different quantities.
    ''' </summary>
    Private Sub chartComparison_ViewChanged(ByVal xMin As Double, ByVal xMax As Double) Handles chartComparison.ViewChanged
        If Not Me.chartComparison.Sync Then Exit Sub
        'comparisonchart
        If zoomChanging Then Exit Sub

        ' Set before AddZoomLevel so that the ViewChanged raised by the continuous chart exits
        ' instead of zooming the comparison chart again.
        zoomChanging = True
        ucResultsContinuous.chartContinuous.AddZoomLevel(xMin, xMax, _
                            ucResultsContinuous.chartContinuous.chart.ChartArea.AxisY.Min, _
                            ucResultsContinuous.chartContinuous.chart.ChartArea.AxisY.Max)
        zoomChanging = False
    End Sub
    ''' <summary>
    ''' Attached only while shown, this redraws the continuous chart onto a print chart with the
    ''' selected continuous type.
    ''' </summary>
    Private Sub chartContinuous_DrawChartForPrinting(ByVal chart As LORDATIX.UI.Win.ChartEx)
        Charts.DrawContinuous(chart, True, currentAnalysis, SelectedContinuousType, ResultItemNumber)
    End Sub

    ''' <summary>
    ''' Mirrors a continuous-chart scroll onto the comparison chart, but only when sync is on and a
    ''' comparison exists; without a comparison that chart is hidden.
    ''' </summary>
    Private Sub chartContinuous_ScrollXChanged(ByVal offset As Integer)
        If Not Me.chartComparison.Sync Then Exit Sub
        ' ComparisonChart
        If currentAnalysis.ComparisonInputs.ComparisonType.GetValue = eComparisonType.None Then Exit Sub
        If zoomChanging Then Exit Sub

        zoomChanging = True
        chartComparison.SetScrollX(offset)
        zoomChanging = False
    End Sub

    ''' <summary>
    ''' And is not short-circuited, so currentAnalysis must be set whenever this fires, even when
    ''' sync is off.
    ''' </summary>
    Private Sub chartContinuous_ViewChanged(ByVal xMin As Double, ByVal xMax As Double)
        'comparisonchart
        If Not (Me.chartComparison.Sync And currentAnalysis.ComparisonInputs.ComparisonType.GetValue <> eComparisonType.None) Then Exit Sub
        If zoomChanging Then Exit Sub
        zoomChanging = True
        ' Painting is suspended so the comparison chart redraws once, after the new zoom level is
        ' applied, and not partway through.
        chartComparison.chart.SuspendPainting()
        chartComparison.AddZoomLevel(xMin, xMax, _
                            chartComparison.chart.ChartArea.AxisY.Min, _
                            chartComparison.chart.ChartArea.AxisY.Max)

        chartComparison.chart.ResumePainting()
        zoomChanging = False
    End Sub
    ''' <summary>
    ''' Stores the map's center in the analysis so that DrawMap's SetView restores the same view the
    ''' next time the map is drawn.
    ''' </summary>
    Private Sub Map_MapCenterChanged(ByVal viewLongitude As Double, ByVal viewLatitude As Double)
        If currentAnalysis Is Nothing Then Exit Sub
        currentAnalysis.CenterLatitude.SetValue(viewLatitude)
        currentAnalysis.CenterLongitude.SetValue(viewLongitude)
    End Sub

    ''' <summary>
    ''' WriteKML is passed as a callback that receives the output stream and writes the document
    ''' body.
    ''' </summary>
    Private Sub Map_ExportToKML(ByVal filename As String)
        Reports.KML.ToKML(Application.Project, filename, AddressOf WriteKML)
    End Sub
    Private Sub Map_ExportToKMZ(ByVal filename As String)
        Reports.KML.ToKMZ(Application.Project, filename, AddressOf WriteKML)
    End Sub
    ''' <summary>
    ''' Only writes the zoom level when it differs, which avoids needless updates to the stored
    ''' value when the map reports the level it already has.
    ''' </summary>
    Private Sub Map_ZoomChanged(ByVal zoomLevel As Integer)
        If currentAnalysis Is Nothing Then Exit Sub
        If zoomLevel <> currentAnalysis.MapZoomLevel.GetValue() Then
            currentAnalysis.MapZoomLevel.SetValue(zoomLevel)
        End If
    End Sub

    ''' <summary>
    ''' Builds the suggested file name from the project title, the short analysis-type name, the
    ''' first selected profile's title and the continuous type, joined in that order; at least one
    ''' profile must be selected.
    ''' </summary>
    Private Sub ucResultsContinuous_FileNameRequested(ByRef filename As String) Handles ucResultsContinuous.FileNameRequested
        filename = Application.Project.Title & "" &
                    AnalysisType.ToShortString(AnalysisType.eAnalysisType.SmoothnessAssurance) & "" &
                    currentAnalysis.SelectedProfiles(0).Expand(currentAnalysis.FilesReadOnly).Title & "" &
                    ContinuousType.ToString(SelectedContinuousType)
    End Sub
    ''' <summary>
    ''' Empties both charts and both grids; clearing currentAnalysis makes UpdateLanguage and the
    ''' map handlers exit early until UpdateData runs again.
    ''' </summary>
    Friend Overrides Sub ClearData()
        chartComparison.Clear()
        ucResultsContinuous.Clear()
        grdBefore.DataSource = Nothing
        grdAfter.DataSource = Nothing

        currentAnalysis = Nothing
    End Sub

    ''' <summary>
    ''' Both selections are kept in properties because the print handlers, DrawMap and WriteKML
    ''' later read them instead of taking parameters.
    ''' </summary>
    Friend Sub UpdateData(ByVal resultItemNumber As eSAMResultItemNumber, ByVal continuousType As eContinuousType)
        Me.ResultItemNumber = resultItemNumber
        Me.SelectedContinuousType = continuousType

        ucResultsContinuous.Clear()
        chartComparison.Clear()
        ' The analysis is always looked up from the project, so this view reflects the project's
        ' current smoothness-assurance analysis and not a cached one.
        currentAnalysis = DirectCast(Application.Project.Analyses(AnalysisType.eAnalysisType.SmoothnessAssurance), Analysis)
        ' When the analysis has not been run, the charts and grids stay cleared, but the map and
        ' the language strings below are still updated.
        If currentAnalysis.Analyzed Then
            Charts.DrawContinuous(ucResultsContinuous.chartContinuous.chart, False, currentAnalysis, continuousType, resultItemNumber)
            ucResultsContinuous.chartContinuous.Maximized = True
            Dim chartXMin As Double = ucResultsContinuous.chartContinuous.chart.ChartArea.AxisX.Min
            Dim chartXMax As Double = ucResultsContinuous.chartContinuous.chart.ChartArea.AxisX.Max

            ' With no comparison, the continuous chart spans both table rows and takes the place
            ' of the hidden comparison chart.
            If currentAnalysis.ComparisonInputs.ComparisonType.GetValue = eComparisonType.None Then
                chartComparison.Visible = False
                tblCharts.SetRowSpan(ucResultsContinuous, 2)
            Else

                tblCharts.SetRowSpan(ucResultsContinuous, 1)
                chartComparison.Visible = True
                Charts.DrawComparison(chartComparison.chart, currentAnalysis, resultItemNumber, False)
                chartComparison.Maximized = True
                ' The shared X range is the union of both charts' ranges; for example, continuous
                ' 0 to 1200 and comparison 100 to 1500 give 0 to 1500, so the two charts start
                ' from the same view.
                chartXMin = Math.Min(chartXMin, chartComparison.chart.ChartArea.AxisX.Min)
                chartXMax = Math.Max(chartXMax, chartComparison.chart.ChartArea.AxisX.Max)
                chartComparison.ResetZoomHistory(chartXMin, chartXMax)
            End If
            ' The guard stops the ViewChanged raised by this reset from being pushed back to the
            ' comparison chart, which has already been reset to the same range.
            zoomChanging = True
            ucResultsContinuous.chartContinuous.ResetZoomHistory(chartXMin, chartXMax)
            zoomChanging = False

            ' Column updates are batched between BeginUpdate and EndUpdate, and BestFitColumns
            ' runs after EndUpdate, so widths are measured on the populated columns.
            gvBefore.BeginUpdate()
            ' The False argument selects the results without grinding; the after-grinding grid
            ' below passes True.
            grdBefore.DataSource = Tables.CreateResultsContinuousTable(currentAnalysis, currentAnalysis.Results.RQContinuous(resultItemNumber, False, continuousType), LORDATIX.ControlChars.CrLf)
            gvBefore.PopulateColumns()
            grdBefore.UpdateColumnFormats()
            gvBefore.EndUpdate()
            gvBefore.BestFitColumns()

            ' Without grinding, the first tab is selected and the tab headers are hidden, so the
            ' empty after-grinding grid cannot be reached.
            If currentAnalysis.Grinded Then
                tabGrids.ShowTabHeader = DevExpress.Utils.DefaultBoolean.True
                gvAfter.BeginUpdate()
                grdAfter.DataSource = Tables.CreateResultsContinuousTable(currentAnalysis, currentAnalysis.Results.RQContinuous(resultItemNumber, True, continuousType), LORDATIX.ControlChars.CrLf)
                gvAfter.PopulateColumns()
                grdAfter.UpdateColumnFormats()
                gvAfter.EndUpdate()
                gvAfter.BestFitColumns()
            Else
                'hide after grinding tab
                tabGrids.SelectedTabPageIndex = 0
                tabGrids.ShowTabHeader = DevExpress.Utils.DefaultBoolean.False
                grdAfter.DataSource = Nothing
            End If
        End If
        ' When the control is hidden, the map is not drawn here; Show draws it when the control is
        ' displayed.
        If Visible Then DrawMap()
        UpdateLanguage()
    End Sub

    ''' <summary>
    ''' Refreshes the tab captions and the child controls' strings; it does nothing until an
    ''' analysis has been loaded.
    ''' </summary>
    Friend Overrides Sub UpdateLanguage()
        If currentAnalysis Is Nothing Then Exit Sub
        tbpBefore.Text = Languages.My.Resources.Strings.NoGrinding
        tbpAfter.Text = Languages.My.Resources.Strings.AfterGrinding
        ucResultsContinuous.UpdateStrings()
        chartComparison.UpdateStrings()
    End Sub
    ''' <summary>
    ''' Unsubscribes the map handlers before the map is detached, and drops its legend, so a
    ''' detached map no longer writes center or zoom into the analysis.
    ''' </summary>
    Friend Overrides Sub Hide()
        Visible = False
        If ucResultsContinuous.MapPresent Then
            RemoveHandler Me.ucResultsContinuous.map.MapCenterChanged, AddressOf Map_MapCenterChanged
            RemoveHandler Me.ucResultsContinuous.map.ExportToKML, AddressOf Map_ExportToKML
            RemoveHandler Me.ucResultsContinuous.map.ExportToKMZ, AddressOf Map_ExportToKMZ
            RemoveHandler Me.ucResultsContinuous.map.ZoomChanged, AddressOf Map_ZoomChanged

            ucResultsContinuous.map.Legend = Nothing
            ucResultsContinuous.DetachMap()
        End If

        ' Removing these stops the continuous chart from driving the comparison chart or printing
        ' while the control is hidden.
        RemoveHandler ucResultsContinuous.chartContinuous.DrawChartForPrinting, AddressOf chartContinuous_DrawChartForPrinting
        RemoveHandler ucResultsContinuous.chartContinuous.ScrollXChanged, AddressOf chartContinuous_ScrollXChanged
        RemoveHandler ucResultsContinuous.chartContinuous.ViewChanged, AddressOf chartContinuous_ViewChanged
    End Sub
    ''' <summary>
    ''' DrawMap runs first because its Initialize call decides whether a map exists, which
    ''' MapPresent then reports; each AddHandler adds another subscription, so a second Show without
    ''' Hide would run each handler twice.
    ''' </summary>
    Friend Overrides Sub Show()
        DrawMap()
        If ucResultsContinuous.MapPresent Then
            AddHandler Me.ucResultsContinuous.map.MapCenterChanged, AddressOf Map_MapCenterChanged
            AddHandler Me.ucResultsContinuous.map.ExportToKML, AddressOf Map_ExportToKML
            AddHandler Me.ucResultsContinuous.map.ExportToKMZ, AddressOf Map_ExportToKMZ
            AddHandler Me.ucResultsContinuous.map.ZoomChanged, AddressOf Map_ZoomChanged
        End If
        AddHandler ucResultsContinuous.chartContinuous.DrawChartForPrinting, AddressOf chartContinuous_DrawChartForPrinting
        AddHandler ucResultsContinuous.chartContinuous.ScrollXChanged, AddressOf chartContinuous_ScrollXChanged
        AddHandler ucResultsContinuous.chartContinuous.ViewChanged, AddressOf chartContinuous_ViewChanged
        Visible = True
    End Sub

    ''' <summary>
    ''' The second Initialize argument requests a map only when the selected profiles have routes in
    ''' the project files; without one, nothing more is drawn.
    ''' </summary>
    Private Sub DrawMap()
        ucResultsContinuous.Initialize(True, currentAnalysis.SelectedProfiles.HasRoutes(Application.Project.Files), False)

        If ucResultsContinuous.MapPresent Then

            ' Only the first selected profile is mapped, and its file supplies the location text
            ' and the start/stop markers.
            Dim selection As ExpandedSelection = currentAnalysis.SelectedProfiles(0).Expand(currentAnalysis.FilesReadOnly)

            ' Get the template from the resource dictionary
            Dim tooltipTemplate As System.Windows.DataTemplate = Me.ucResultsContinuous.map.FindTemplate("PolylineTooltipTemplate")

            ucResultsContinuous.map.ClearOverlays()
            ' If you don't set your zoom/center here and instead wait until after you 
            ' add all of your geometry, then you can just use default zooming by commenting
            ' out this line
            ucResultsContinuous.map.SetView(currentAnalysis.MapZoomLevel.GetValue(), currentAnalysis.CenterLatitude.GetValue(), currentAnalysis.CenterLongitude.GetValue())
            ' Overlays and route files are cleared first, so repeated calls replace the drawing
            ' instead of stacking on it.
            ucResultsContinuous.map.RouteFiles.Clear()

            MapUtils.AddNavigationItem(ucResultsContinuous.map, selection.File)

            ' The three tooltip properties are registered once and shared by every polyline's
            ' ExtendedData; the tooltip template shows the start location, the stop location and
            ' the value.
            Dim ExtendedProps As New ExtendedPropertySet()
            ExtendedProps.RegisterProperty("tooltip1", "tooltip1", GetType(String), String.Empty)
            ExtendedProps.RegisterProperty("tooltip2", "tooltip2", GetType(String), String.Empty)
            ExtendedProps.RegisterProperty("tooltip3", "tooltip3", GetType(String), String.Empty)
            ' One red fill is shared by all before-grinding segments; the after-grinding pass
            ' creates its own blue fill.
            Dim shapeFill As New MapShapeFill
            shapeFill.Stroke = System.Windows.Media.Brushes.Red
            shapeFill.StrokeThickness = 6

            ' Line *********************************************************************************
            Dim deviations As ResultsContinuous = currentAnalysis.Results.RQContinuous(ResultItemNumber, False, SelectedContinuousType)
            ' The loop count comes from the coordinate table's row count, and each row index is
            ' used to look up the matching DeviationSegments entry.
            For i As Integer = 0 To Tables.CreateContinuousTableWithCoordinates(currentAnalysis, deviations, "").Rows.Count - 1
                Dim segStat As SegmentStats = deviations.DeviationSegments(i)
                Dim polyline As New PolylineData()
                ' BeginInit and EndInit wrap all the polyline settings, so it is set up as a whole
                ' before it is added to the map.
                polyline.BeginInit()
                polyline.Points = New LocationCollection()
                For Each point As System.Windows.Point In segStat.Route
                    ' Route points store longitude in X and latitude in Y, so they are swapped
                    ' into Location's latitude-first order.
                    polyline.Points.Add(New Location(point.Y, point.X))
                Next
                polyline.ShapeFill = shapeFill
                Dim extended = New ExtendedData(ExtendedProps)
                extended.SetValue("tooltip1", Languages.My.Resources.Strings.LocationStart & "" &
                                  Application.Project.LocationText & "" &
                                  Globals.LocationValueToText(selection.File, segStat.StartIndex.GetValue))

                extended.SetValue("tooltip2", Languages.My.Resources.Strings.LocationStop & "" &
                                  Application.Project.LocationText & "" &
                                  Globals.LocationValueToText(selection.File, segStat.StopIndex.GetValue))

                ' The unit is added to the value label only when the value has one.
                If segStat.Value.HasUnits Then
                    extended.SetValue("tooltip3", currentAnalysis.RQIndex.ToString & "" &
                                      segStat.Value.Unit.ToString(LORDATIX.eUnitFormat.ShortNameParantheses) & "" &
                                      segStat.Value.ToString)
                Else
                    extended.SetValue("tooltip3", currentAnalysis.RQIndex.ToString & "" &
                                      segStat.Value.ToString)
                End If
                polyline.ExtendedData = extended
                polyline.ToolTipTemplate = tooltipTemplate
                polyline.EndInit()

                ucResultsContinuous.map.AddShape(polyline)
            Next

            ' After grinding *******************************************************************
            If currentAnalysis.Grinded Then
                ' The after-grinding segments repeat the same steps as the loop above, in blue,
                ' using the results selected by True.
                shapeFill = New MapShapeFill
                shapeFill.Stroke = System.Windows.Media.Brushes.Blue
                shapeFill.StrokeThickness = 6
                deviations = currentAnalysis.Results.RQContinuous(ResultItemNumber, True, SelectedContinuousType)
                For i As Integer = 0 To Tables.CreateContinuousTableWithCoordinates(currentAnalysis, deviations, "").Rows.Count - 1
                    Dim segStat As SegmentStats = deviations.DeviationSegments(i)
                    Dim polyline As New PolylineData()
                    polyline.BeginInit()
                    polyline.Points = New LocationCollection()
                    For Each point As System.Windows.Point In segStat.Route
                        polyline.Points.Add(New Location(point.Y, point.X))
                    Next
                    polyline.ShapeFill = shapeFill
                    Dim extended = New ExtendedData(ExtendedProps)
                    extended.SetValue("tooltip1", Languages.My.Resources.Strings.LocationStart & "" &
                                      Application.Project.LocationText & "" &
                                      Globals.LocationValueToText(selection.File, segStat.StartIndex.GetValue))
                    extended.SetValue("tooltip2", Languages.My.Resources.Strings.LocationStop & "" &
                                      Application.Project.LocationText & "" &
                                      Globals.LocationValueToText(selection.File, segStat.StopIndex.GetValue))
                    If segStat.Value.HasUnits Then
                        extended.SetValue("tooltip3", currentAnalysis.RQIndex.ToString & "" &
                                          segStat.Value.Unit.ToString(LORDATIX.eUnitFormat.ShortNameParantheses) & "" &
                                          segStat.Value.ToString)
                    Else
                        extended.SetValue("tooltip3", currentAnalysis.RQIndex.ToString & "" &
                                          segStat.Value.ToString)
                    End If
                    polyline.ExtendedData = extended
                    polyline.ToolTipTemplate = tooltipTemplate
                    polyline.EndInit()

                    ucResultsContinuous.map.AddShape(polyline)
                Next
                ' The red/blue legend is only built when both layers are drawn; without grinding,
                ' the map shows only red segments and no legend.
                Dim profiles As New List(Of Tuple(Of Drawing.Color, String))
                profiles.Add(New Tuple(Of Drawing.Color, String)(Drawing.Color.Red, Languages.My.Resources.Strings.NoGrinding))
                profiles.Add(New Tuple(Of Drawing.Color, String)(Drawing.Color.Blue, Languages.My.Resources.Strings.AfterGrinding))
                ucResultsContinuous.map.Legend = Utils.CreateLegend(New ObjectModel.ReadOnlyCollection(Of Tuple(Of Drawing.Color, String))(profiles))

            End If
            ' Start and stop markers for the selected file and section are added after all segment
            ' lines.
            MapUtils.DrawStartStop(ucResultsContinuous.map, selection.File, selection.Section)
        End If

    End Sub

    ''' <summary>
    ''' Writes the KML body to the stream supplied by the KML/KMZ export: a root kml element, a
    ''' style, the section start/stop and events, then one folder of deviation segments, and a
    ''' second folder when the analysis was grinded.
    ''' </summary>
    Private Sub WriteKML(ByVal targetProject As Project, ByVal stream As IO.Stream)
        Dim selection As ExpandedSelection = currentAnalysis.SelectedProfiles(0).Expand(currentAnalysis.FilesReadOnly)

        Dim writer As System.Xml.XmlWriter = Reports.KML.CreateXmlWriter(stream)
        writer.WriteStartElement("kml")
        writer.WriteElementString("name", Application.Project.Title)
        writer.WriteElementString("open", "1")
        ' set styling
        Reports.KML.WriteStyle(writer, "blueLineGreenPoly", Drawing.Color.Red, 8)

        ' A folder named after the selection wraps the content only when a profile is selected;
        ' the matching end element below uses the same test, so nesting stays balanced.
        If selection.Profile IsNot Nothing Then
            writer.WriteStartElement("Folder")
            writer.WriteElementString("name", selection.Title)
        End If

        ' write StartStop for section (if any)
        Reports.KML.WriteSectionStartStop(writer, selection.Section)
        Reports.KML.WriteEvents(writer, selection.File)

        ' The value label is the RQ index, with the long threshold's unit appended when that
        ' threshold has units.
        Dim ValueType As String = currentAnalysis.RQIndex.ToString
        If currentAnalysis.SelectedAnalysis.LongThreshold.HasUnits Then
            ValueType &= currentAnalysis.SelectedAnalysis.LongThreshold.Unit.ToString(LORDATIX.eUnitFormat.ShortNameSpaceAndParantheses)
        End If
        writer.WriteStartElement("Folder")
        writer.WriteElementString("name", "" & ContinuousType.ToString(SelectedContinuousType) & "")
        ' The False argument selects the segments without grinding; the folder below passes True
        ' for the after-grinding segments.
        Reports.KML.WriteDefects(writer, selection.File, ValueType, currentAnalysis.Results.RQContinuous(ResultItemNumber, False, SelectedContinuousType).DeviationSegments)
        writer.WriteEndElement()
        If currentAnalysis.Grinded Then
            writer.WriteStartElement("Folder")
            writer.WriteElementString("name", "" & ContinuousType.ToString(SelectedContinuousType) & "")
            Reports.KML.WriteDefects(writer, selection.File, ValueType, currentAnalysis.Results.RQContinuous(ResultItemNumber, True, SelectedContinuousType).DeviationSegments)
            writer.WriteEndElement()
        End If
        If selection.Profile IsNot Nothing Then
            writer.WriteEndElement()
        End If
        writer.WriteEndElement()
        writer.WriteEndElement()
        ' Closing the writer flushes the written XML into the stream before control returns to the
        ' export routine.
        writer.Close()

    End Sub
End Class
End Namespace
