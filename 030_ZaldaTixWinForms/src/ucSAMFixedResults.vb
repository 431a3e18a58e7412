' Shows fixed-interval smoothness assurance results as a grid, a results chart, an optional
' comparison chart and a map of segments coloured by pass or fail, and exports the same segments
' to KML or KMZ. UpdateData stores the item number and comparison data, takes the analysis from
' the current project, fills the grid and charts, and draws the map when the control is visible.
' Show and Hide add and remove the map and print handlers in matching pairs. Those handlers,
' DrawMap and WriteKML all read moAnalysis, which ClearData sets to Nothing. DrawMap and WriteKML
' both walk the raw segment list and pair each entry with the grinded list by position.
Imports C1.Win.C1Chart
Imports DevExpress.XtraGrid.Views
Imports Telerik.Windows.Controls.Map

Partial Class ucSAMFixedResults

    ''' <summary>
    ''' Set by UpdateData and cleared by ClearData; only the map centre and zoom handlers check it
    ''' for Nothing, while the other members dereference it directly.
    ''' </summary>
    Private moAnalysis As Common.Analyses.SAM.Analysis

    ''' <summary>
    ''' Set by UpdateData and read again by the print handler, DrawMap and the map tooltips, so
    ''' every redraw uses the item chosen in the last update.
    ''' </summary>
    Private Property ItemNumber As Common.Analyses.SAM.eSAMResultItemNumber
    Private Property Comparisons As IReadOnlyDictionary(Of Common.Analyses.SAM.SAMResultKey, Common.TGClass)

    ''' <summary>
    ''' Redraws the comparison for printing with True as the last argument, where UpdateData passes
    ''' False for on-screen drawing.
    ''' </summary>
    Private Sub chartComparison_DrawChartForPrinting(aoChart As LORDATIX.UI.Win.ChartEx) Handles chartComparison.DrawChartForPrinting
        Reports.Analyses.SAM.Charts.DrawComparison(aoChart, moAnalysis, Comparisons, True)
    End Sub

    ''' <summary>
    ''' Not wired with Handles: Show attaches it, and Hide and ClearData detach it, so results
    ''' printing only redraws while the control is shown.
    ''' </summary>
    Private Sub chartResults_DrawChartForPrinting(aoChart As LORDATIX.UI.Win.ChartEx)
        Reports.Analyses.SAM.Charts.DrawFixed(aoChart, True, ItemNumber)
    End Sub


    ''' <summary>
    ''' Saves the user's map centre in the analysis so the next DrawMap call restores it through
    ''' SetView; note the event supplies longitude before latitude.
    ''' </summary>
    Private Sub Map_MapCenterChanged(afLongitude As Double, afLatitude As Double)
        If moAnalysis Is Nothing Then Return
        moAnalysis.CenterLatitude.SetValue(afLatitude)
        moAnalysis.CenterLongitude.SetValue(afLongitude)
    End Sub

    Private Sub Map_ExportToKML(asFile As String)
        ' WriteKML is passed as the content writer, so KML and KMZ exports hold the same
        ' placemarks.
        Reports.KML.ToKML(Common.Workspace.Project, asFile, AddressOf WriteKML)
    End Sub

    Private Sub Map_ExportToKMZ(asFile As String)
        Reports.KML.ToKMZ(Common.Workspace.Project, asFile, AddressOf WriteKML)
    End Sub

    Private Sub Map_ZoomChanged(aiLevel As Integer)
        If moAnalysis Is Nothing Then Exit Sub
        ' Skips SetValue when the level is unchanged, so an unchanged zoom does not write the
        ' stored value again.
        If aiLevel = moAnalysis.MapZoomLevel.GetValue Then Exit Sub
        moAnalysis.MapZoomLevel.SetValue(aiLevel)
    End Sub

    Private Sub ucResults_FileNameRequested(ByRef asFileName As String) Handles ucResults.FileNameRequested
        ' Builds a name such as project title, analysis short name, first selected profile title
        ' and fixed-interval label joined by " - "; it needs moAnalysis set and at least one
        ' selected profile.
        asFileName = $"{Common.Workspace.Project.Title} - {Common.AnalysisType.ToShortString(Common.eAnalysisType.SmoothnessAssurance)} -" &
                     $" {moAnalysis.SelectedProfiles.Item(0).Expand(moAnalysis.FilesReadOnly).Title} - {Languages.Strings.FixedInterval}"
    End Sub

    Public Overrides Sub ClearData()
        moAnalysis = Nothing
        ' Detaching here means only a later Show attaches the print handler again.
        RemoveHandler ucResults.Chart.DrawChartForPrinting, AddressOf chartResults_DrawChartForPrinting
        ucResults.Clear()
        chartComparison.Clear()
    End Sub

    Public Overloads Sub UpdateData(aiItemNumber As Common.Analyses.SAM.eSAMResultItemNumber, aComparisons As IReadOnlyDictionary(Of Common.Analyses.SAM.SAMResultKey, Common.TGClass))

        ' Inputs are stored before anything is drawn because DrawMap and the print handlers read
        ' these properties.
        Comparisons = aComparisons
        ItemNumber = aiItemNumber
        moAnalysis = DirectCast(Common.Workspace.Project.Analyses(Common.eAnalysisType.SmoothnessAssurance), Common.Analyses.SAM.Analysis)

        Dim laXRange = ucResults.Chart.Chart.ChartArea.AxisX

        ' The combined range starts from the results chart's current X axis and is widened by the
        ' comparison chart below, e.g. 0–500 and 100–800 give 0–800.
        Dim lfMin As Double = laXRange.Min
        Dim lfMax As Double = laXRange.Max

        If moAnalysis.Analyzed Then
            With ucResults.Table
                ' BeginUpdate and EndUpdate bracket the data source swap and the chart drawing.
                .BeginUpdate()
                ' Passes vbCrLf here, where DrawMap and WriteKML pass a space when building the
                ' same table.
                .DataSource = Reports.Analyses.SAM.Tables.CreateResultsFixedTable(moAnalysis, vbCrLf, ItemNumber)
                ' Columns are rebuilt from the new data source before their formats are applied.
                ucResults.TableView.PopulateColumns()
                .UpdateColumnFormats()

                ' With no comparison, the comparison chart is hidden and the results control spans
                ' both layout rows.
                If moAnalysis.ComparisonInputs.ComparisonType.GetValue = Common.Analyses.SAM.ComparisonType.eComparisonType.None Then
                    chartComparison.Visible = False
                    tblLayout.SetRowSpan(ucResults, 2)
                    Reports.Analyses.SAM.Charts.DrawFixed(ucResults.Chart.Chart, False, ItemNumber)
                Else
                    ' With a comparison, the results take one row and the comparison chart the
                    ' other.
                    tblLayout.SetRowSpan(ucResults, 1)
                    chartComparison.Visible = True
                    Reports.Analyses.SAM.Charts.DrawFixed(ucResults.Chart.Chart, False, ItemNumber)
                    Reports.Analyses.SAM.Charts.DrawComparison(chartComparison.Chart, moAnalysis, Comparisons, False)
                    lfMin = Math.Min(lfMin, chartComparison.Chart.ChartArea.AxisX.Min)
                    lfMax = Math.Max(lfMax, chartComparison.Chart.ChartArea.AxisX.Max)
                    ' Resets the comparison chart's zoom history to the combined range, so its
                    ' full view covers both charts' X extents.
                    chartComparison.ResetZoomHistory(lfMin, lfMax)
                End If
                .EndUpdate()
                ' Column widths are fitted after EndUpdate so they reflect the final data.
                ucResults.TableView.BestFitColumns()

                ' The map is only drawn when the control is visible and the WPF host is available;
                ' otherwise Show draws it later.
                If MyBase.Visible AndAlso Wpf.WpfHost.IsAvailable Then DrawMap()
            End With
        Else
            ' An analysis that is not yet analysed leaves both charts and the grid empty.
            ucResults.Clear()
            chartComparison.Clear()
        End If
        ' Strings are refreshed in both branches.
        ucResults.UpdateStrings()
        chartComparison.UpdateStrings()
    End Sub

    Public Overrides Sub UpdateLanguage()
        ' Calls the parameterless UpdateData overload before refreshing the display strings.
        UpdateData()
        ucResults.UpdateStrings()
        chartComparison.UpdateStrings()
    End Sub

    Friend Sub New()
        InitializeComponent()
        ucResults.Initialize(True, False, True)
        ' Navigation controls are turned off on the results chart.
        ucResults.Chart.ShowNavControls = False
    End Sub

    ''' <summary>
    ''' Undoes Show step by step: clears the legend, removes the four map handlers and the print
    ''' handler, and detaches the map, so repeated Show and Hide calls never stack handlers.
    ''' </summary>
    Public Overrides Sub Hide()
        MyBase.Visible = False
        If ucResults.HasMap Then
            ucResults.Map.Legend = Nothing
            RemoveHandler ucResults.Map.MapCenterChanged, AddressOf Map_MapCenterChanged
            RemoveHandler ucResults.Map.ExportToKML, AddressOf Map_ExportToKML
            RemoveHandler ucResults.Map.ExportToKMZ, AddressOf Map_ExportToKMZ
            RemoveHandler ucResults.Map.ZoomChanged, AddressOf Map_ZoomChanged
            ucResults.DetachMap()
        End If
        RemoveHandler ucResults.Chart.DrawChartForPrinting, AddressOf chartResults_DrawChartForPrinting
    End Sub

    Public Overrides Sub Show()
        ' DrawMap runs first and may initialise the results control, so HasMap is checked only
        ' after it.
        If Wpf.WpfHost.IsAvailable Then DrawMap()
        If ucResults.HasMap Then
            AddHandler ucResults.Map.MapCenterChanged, AddressOf Map_MapCenterChanged
            AddHandler ucResults.Map.ExportToKML, AddressOf Map_ExportToKML
            AddHandler ucResults.Map.ExportToKMZ, AddressOf Map_ExportToKMZ
            AddHandler ucResults.Map.ZoomChanged, AddressOf Map_ZoomChanged
        End If
        AddHandler ucResults.Chart.DrawChartForPrinting, AddressOf chartResults_DrawChartForPrinting
        ' Visible is set last, after the map is drawn and the handlers are attached.
        MyBase.Visible = True
    End Sub

    Private Sub DrawMap()
        Dim liIndex As Integer
        Dim loSegmentStats As Common.SegmentStats
        Dim loSegmentStatsGrinded As Common.SegmentStats

        Dim loResultsFixed As Common.Analyses.RQ.ResultsFixed
        Dim loResultsFixedGrinded As Common.Analyses.RQ.ResultsFixed = Nothing

        Dim loSelectedProfile As Common.ExpandedSelection

        ' Without a map nothing is drawn, and the control is not reinitialised.
        If Not ucResults.HasMap Then Exit Sub

        loSelectedProfile = moAnalysis.SelectedProfiles.Item(0).Expand(moAnalysis.FilesReadOnly)

        ' Reinitialises with the route flag taken from whether the selected profiles have routes
        ' in the project files.
        ucResults.Initialize(True, moAnalysis.SelectedProfiles.HasRoutes(Common.Workspace.Project.Files), True)
        ' Old overlays and navigation items are cleared so a redraw does not duplicate shapes.
        ucResults.Map.ClearOverlays()
        ucResults.Map.NavigationItems.Clear()

        MapUtils.AddNavigationItem(ucResults.Map, loSelectedProfile.File, loSelectedProfile.Section)

        ' The navigation item is added even when results are not available; segments are drawn
        ' only after analysis.
        If Not moAnalysis.Analyzed Then Exit Sub

        Dim loTooltipTemplate As System.Windows.DataTemplate = ucResults.Map.FindTemplate("RQFixedTooltip")

        ' Restores the zoom and centre saved by the map event handlers.
        ucResults.Map.SetView(moAnalysis.MapZoomLevel.GetValue, moAnalysis.CenterLatitude.GetValue, moAnalysis.CenterLongitude.GetValue)
        MapUtils.DrawStartStop(ucResults.Map, loSelectedProfile.File, loSelectedProfile.Section)

        ' Blue marks a passed segment, red a failed one, and black round caps make the endpoint
        ' dots.
        Dim loSegmentOnFill As New MapShapeFill
        loSegmentOnFill.Stroke = System.Windows.Media.Brushes.RoyalBlue
        loSegmentOnFill.StrokeThickness = 6

        Dim loSegmentOffFill As New MapShapeFill
        loSegmentOffFill.Stroke = System.Windows.Media.Brushes.Red
        loSegmentOffFill.StrokeThickness = 6

        Dim loEndPointFill As New MapShapeFill
        loEndPointFill.Stroke = System.Windows.Media.Brushes.Black
        loEndPointFill.StrokeThickness = 9
        loEndPointFill.StrokeEndLineCap = System.Windows.Media.PenLineCap.Round
        loEndPointFill.StrokeStartLineCap = System.Windows.Media.PenLineCap.Round
        loEndPointFill.StrokeThickness = 9

        ' Each segment's polyline carries these three keys as ExtendedData, filled below with
        ' start, stop and value lines.
        Dim loPropertySet = New ExtendedPropertySet
        loPropertySet.RegisterProperty("start", "start", GetType(String), String.Empty)
        loPropertySet.RegisterProperty("stop", "stop", GetType(String), String.Empty)
        loPropertySet.RegisterProperty("values", "values", GetType(List(Of String)), Nothing)

        ' The table is used only for its column captions (0, 1, 3 and 5) in tooltips.
        Dim loTable = Reports.Analyses.SAM.Tables.CreateResultsFixedTable(moAnalysis, " ", ItemNumber)

        loResultsFixed = moAnalysis.Results.RQFixed(ItemNumber, False)
        ' Grinded results are fetched only when Grinded is set; otherwise the variable stays
        ' Nothing and is never read.
        If moAnalysis.Grinded Then loResultsFixedGrinded = moAnalysis.Results.RQFixed(ItemNumber, True)

        ' liIndex advances for every segment, including skipped ones, so it always matches the
        ' grinded list position; if segment 0 is invalid, segment 1 still reads grinded entry 1.
        For Each loSegmentStats In loResultsFixed.SegmentStats

            ' If the value is invalid or marked to be left out then it can't contribute to the end result
            If Not loSegmentStats.Valid OrElse loSegmentStats.LeaveOut Then
                ' Increment our selected segment index
                liIndex += 1
                Continue For
            End If

            ' The raw pass or fail result is the default, and the grinded result replaces it when
            ' grinding applies.
            Dim lbExceedsThreshold As Boolean = loSegmentStats.ExceedsThreshold

            Dim loTooltipText As New List(Of String)
            loTooltipText.Add($"{loTable.Columns(3).Caption}: {loSegmentStats.Value.ToString}")
            If moAnalysis.Grinded Then
                ' Assumes the grinded segment list has the same order and at least as many entries
                ' as the raw list.
                loSegmentStatsGrinded = loResultsFixedGrinded.SegmentStats(liIndex)
                loTooltipText.Add($"{loTable.Columns(5).Caption}: {loSegmentStatsGrinded.Value.ToString}")
                lbExceedsThreshold = loSegmentStatsGrinded.ExceedsThreshold
            End If

            Dim loEDataPolyline = New ExtendedData(loPropertySet)

            loEDataPolyline.SetValue("start", $"{Languages.Strings.LocationStart} {loTable.Columns(0).Caption}: {Reports.Utils.LocationValueToText(loSelectedProfile.File, loSegmentStats.StartIndex.GetValue)}")
            loEDataPolyline.SetValue("stop", $"{Languages.Strings.LocationStop} {loTable.Columns(1).Caption}: {Reports.Utils.LocationValueToText(loSelectedProfile.File, loSegmentStats.StopIndex.GetValue)}")
            loEDataPolyline.SetValue("values", loTooltipText)

            ' Segments with an empty route get no shape, but the index still advances below.
            If loSegmentStats.Route.Count Then
                Dim loPolyline = New PolylineData
                loPolyline.BeginInit()
                loPolyline.Points = New LocationCollection
                For Each loPoint In loSegmentStats.Route
                    ' Map locations take latitude first, so Y goes before X.
                    loPolyline.Points.Add(New Location(loPoint.Y, loPoint.X))
                Next
                If lbExceedsThreshold Then
                    loPolyline.ShapeFill = loSegmentOffFill
                Else
                    loPolyline.ShapeFill = loSegmentOnFill
                End If
                loPolyline.ExtendedData = loEDataPolyline
                loPolyline.ToolTipTemplate = loTooltipTemplate
                loPolyline.EndInit()
                ucResults.Map.AddShape(loPolyline)

                ' A zero-length line with round caps and thickness 9 draws a dot at each route
                ' end; ZIndex 1 raises it above the segment polylines.
                Dim loLine As New LineData()
                loLine.Point1 = New Location(loSegmentStats.Route.First.Y, loSegmentStats.Route.First.X)
                loLine.Point2 = loLine.Point1
                loLine.ShapeFill = loEndPointFill
                loLine.ZIndex = 1
                ucResults.Map.AddShape(loLine)

                loLine = New LineData()
                loLine.Point1 = New Location(loSegmentStats.Route.Last.Y, loSegmentStats.Route.Last.X)
                loLine.Point2 = loLine.Point1
                loLine.ShapeFill = loEndPointFill
                loLine.ZIndex = 1
                ucResults.Map.AddShape(loLine)
            End If

            ' Increment our selected segment index
            liIndex += 1
        Next

        ' The legend colours match the passed and failed fills above.
        Dim loLegendItems As New List(Of Tuple(Of Color, String))
        loLegendItems.Add(New Tuple(Of Color, String)(Color.RoyalBlue, "Segment passed"))
        loLegendItems.Add(New Tuple(Of Color, String)(Color.Red, "Segment failed"))
        ucResults.Map.Legend = Utils.CreateLegend(New ObjectModel.ReadOnlyCollection(Of Tuple(Of Color, String))(loLegendItems))

    End Sub

    ''' <summary>
    ''' Writes a KML Document with passed and failed styles, a folder for the profile and a
    ''' fixed-interval folder holding one Placemark per valid segment.
    ''' </summary>
    Private Sub WriteKML(aoProject As Common.Project, aoStream As System.IO.Stream)
        Dim loSB = New System.Text.StringBuilder

        Dim loTable = Reports.Analyses.SAM.Tables.CreateResultsFixedTable(moAnalysis, " ", ItemNumber)
        Dim loStream As Xml.XmlWriter = Reports.KML.CreateXmlWriter(aoStream)

        Dim loSegmentStats As Common.SegmentStats
        Dim loSegmentStatsGrinded As Common.SegmentStats

        Dim loResultsFixed As Common.Analyses.RQ.ResultsFixed
        Dim loResultsFixedGrinded As Common.Analyses.RQ.ResultsFixed

        Dim lbExceedsThreshold As Boolean
        Dim liIndex As Integer

        Dim loSelectedProfile As Common.ExpandedSelection

        loSelectedProfile = moAnalysis.SelectedProfiles.Item(0).Expand(moAnalysis.FilesReadOnly)

        ' Both raw and grinded results are read for Item1 up front; the grinded set is used only
        ' when Grinded is set.
        loResultsFixed = moAnalysis.Results.RQFixed(Common.Analyses.SAM.eSAMResultItemNumber.Item1, False)
        loResultsFixedGrinded = moAnalysis.Results.RQFixed(Common.Analyses.SAM.eSAMResultItemNumber.Item1, True)

        With loStream
            .WriteStartElement("Document")
            .WriteElementString("name", aoProject.Title)
            .WriteElementString("open", "1")

            Reports.KML.WriteStyle(loStream, "passed", System.Drawing.Color.LightSkyBlue, 6)
            Reports.KML.WriteStyle(loStream, "failed", System.Drawing.Color.SandyBrown, 6)

            .WriteStartElement("Folder")
            .WriteElementString("name", loSelectedProfile.Title)
            .WriteElementString("open", "1")
            Reports.KML.WriteSectionStartStop(loStream, loSelectedProfile.Section)

            .WriteStartElement("Folder")
            .WriteElementString("name", Languages.Strings.FixedInterval)

            ' A counted loop keeps raw and grinded entries aligned, since Continue For still
            ' advances liIndex.
            For liIndex = 0 To loResultsFixed.SegmentStats.Count - 1

                ' The flag and description buffer are reset for each segment so nothing carries
                ' over from the previous placemark.
                lbExceedsThreshold = False
                loSB.Clear()

                loSegmentStats = loResultsFixed.SegmentStats(liIndex)

                ' If the value is invalid or marked to be left out then it can't contribute to the end result
                If Not loSegmentStats.Valid OrElse loSegmentStats.LeaveOut Then
                    Continue For
                End If

                .WriteStartElement("Placemark")

                .WriteElementString("name", $"{Common.Workspace.Project.LocationText}: {Reports.Utils.LocationValueToText(loSelectedProfile.File, loSegmentStats.StartIndex.GetValue)} to {Reports.Utils.LocationValueToText(loSelectedProfile.File, loSegmentStats.StopIndex.GetValue)}")

                loSB.AppendLine($"{loTable.Columns(3).Caption}: {loSegmentStats.Value.ToString}")

                If moAnalysis.Grinded Then
                    loSegmentStatsGrinded = loResultsFixedGrinded.SegmentStats(liIndex)
                    lbExceedsThreshold = loSegmentStatsGrinded.ExceedsThreshold
                    loSB.AppendLine($"{loTable.Columns(5).Caption}: {loSegmentStatsGrinded.Value.ToString}")
                Else
                    lbExceedsThreshold = loSegmentStats.ExceedsThreshold
                End If

                ' The styleUrl values point to the two styles written at the start of the
                ' Document.
                If lbExceedsThreshold Then
                    .WriteElementString("styleUrl", "#failed")
                    .WriteElementString("Snippet", "Segment exceeded threshold.")
                Else
                    .WriteElementString("styleUrl", "#passed")
                    .WriteElementString("Snippet", "Segment did not exceeded threshold.")
                End If

                .WriteElementString("description", loSB.ToString)

                .WriteStartElement("LineString")
                ' tessellate set to 1 makes viewers draw the line following the ground.
                .WriteElementString("tessellate", "1")

                .WriteStartElement("coordinates")
                For Each p In loResultsFixed.SegmentStats(liIndex).Route
                    ' KML coordinates are longitude,latitude,altitude, with a space between
                    ' points; invariant culture keeps the decimal point a dot, e.g. "4.35,50.85,0
                    ' ".
                    .WriteValue(p.X.ToString(Globalization.CultureInfo.InvariantCulture) & "," & p.Y.ToString(Globalization.CultureInfo.InvariantCulture) & ",0 ")
                Next
                .WriteEndElement() 'coordinates

                .WriteEndElement() 'LineString
                .WriteEndElement() 'Placemark
            Next

            ' Closes the fixed-interval folder and then the profile folder, in reverse order of
            ' opening.
            .WriteEndElement() 'Folder
            .WriteEndElement() 'Folder

            .WriteEndElement() 'Document

            .WriteEndElement()
            ' Close flushes the written XML to the export stream.
            .Close()
        End With

    End Sub

End Class
