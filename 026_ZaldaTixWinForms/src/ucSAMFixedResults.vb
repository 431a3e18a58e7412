' Shows the fixed-interval results of the SmoothnessAssurance analysis for one result item as a
' grid, a results chart, an optional comparison chart and a map of segment routes, and exports the
' same segments as KML or KMZ. UpdateData stores the item number and fetches the analysis from the
' current project, and the print handlers, DrawMap, WriteKML and the file-name handler all read
' that shared state, so UpdateData must run before them. Show draws the map and attaches the map
' and print handlers, Hide detaches them, and ClearData drops the analysis and clears the charts.
Imports DevExpress.Data
Imports DevExpress.XtraGrid.Views.Base
Imports ZaldaTix.Common.Analyses.SAM
Imports ZaldaTix.Common
Imports System.Text
Imports System.Xml

Namespace ZaldaTix.WinForms
''' <summary>
''' GUI control for displaying SAM Fixed results
''' </summary>
''' <remarks></remarks>
Friend Class ucSAMFixedResults

    ''' <summary>
    ''' Current analyses - used for comparison chart data source
    ''' </summary>
    ''' <remarks></remarks>
    Private analysis As Common.Analyses.SAM.Analysis

    ''' <summary>
    ''' Selects which result item the tables, charts, map and KML use; it is set only by UpdateData
    ''' and reused by UpdateLanguage.
    ''' </summary>
    Private Property myItemNumber As Common.Analyses.SAM.eSAMResultItemNumber

    Friend Sub New()
        InitializeComponent()
        ' The second argument is passed as False here; DrawMap re-initializes with whether the
        ' selected profiles have routes.
        ucResults.Initialize(True, False, True)
        ucResults.chartResults.ShowLine = False
    End Sub

#Region "Charts"
    ''' <summary>
    ''' Redraws the comparison chart for printing with the last argument True, where the on-screen
    ''' draw in UpdateData passes False.
    ''' </summary>
    Private Sub chartComparison_DrawChartForPrinting(chart As LORDATIX.UI.Win.ChartEx) Handles chartComparison.DrawChartForPrinting
        ZaldaTix.Win.Analyses.SAM.Charts.DrawComparison(chart, Me.analysis, myItemNumber, True)
    End Sub

    ''' <summary>
    ''' Has no Handles clause; Show attaches it to the results chart, and Hide and ClearData remove
    ''' it.
    ''' </summary>
    Private Sub chartResults_DrawChartForPrinting(chart As LORDATIX.UI.Win.ChartEx)
        Win.Analyses.SAM.Charts.DrawFixed(chart, True, myItemNumber)
    End Sub

#End Region

#Region "Map"
    ''' <summary>
    ''' Writes the map center back into the analysis so the next DrawMap restores it through
    ''' SetView; ignored while no analysis is loaded.
    ''' </summary>
    Private Sub Map_MapCenterChanged(longitude As Double, latitude As Double)
        If Me.analysis IsNot Nothing Then
            Me.analysis.CenterLatitude.SetValue(latitude)
            Me.analysis.CenterLongitude.SetValue(longitude)
        End If
    End Sub

    Private Sub Map_ExportToKML(fileName As String)
        ' Both exports pass WriteKML as the callback that writes the document body into the output
        ' stream.
        Reports.KML.ToKML(Common.Application.Project, fileName, AddressOf WriteKML)
    End Sub

    Private Sub Map_ExportToKMZ(fileName As String)
        Reports.KML.ToKMZ(Common.Application.Project, fileName, AddressOf WriteKML)
    End Sub

    Private Sub Map_ZoomChanged(zoomLevel As Integer)
        If Me.analysis IsNot Nothing Then
            ' Stores the zoom level only when it differs from the value already held by the
            ' analysis.
            If zoomLevel <> Me.analysis.MapZoomLevel.GetValue() Then
                Me.analysis.MapZoomLevel.SetValue(zoomLevel)
            End If
        End If
    End Sub

#End Region

    Private Sub ucResults_FileNameRequested(ByRef fileName As String) Handles ucResults.FileNameRequested
        ' Builds "project title, short analysis name, first selected profile title, fixed-interval
        ' text"; it needs a loaded analysis with at least one selected profile.
        fileName = Common.Application.Project.Title & ", " &
            Common.AnalysisType.ToShortString(Common.AnalysisType.eAnalysisType.SmoothnessAssurance) & ", " &
            Me.analysis.SelectedProfiles(0).Expand(Me.analysis.FilesReadOnly).Title & ", " &
            My.Resources.Strings.FixedInterval
    End Sub

    Friend Overrides Sub ClearData()
        Me.analysis = Nothing
        ' Detaches the print handler so printing no longer redraws from the cleared analysis.
        RemoveHandler ucResults.chartResults.DrawChartForPrinting, AddressOf chartResults_DrawChartForPrinting
        ucResults.Clear()
        Me.chartComparison.Clear()
    End Sub

    Friend Sub UpdateData(ByVal ItemNumber As Common.Analyses.SAM.eSAMResultItemNumber)

        myItemNumber = ItemNumber

        ' The analysis is fetched again on every call, replacing any earlier reference.
        analysis = DirectCast(Common.Application.Project.Analyses(Common.AnalysisType.eAnalysisType.SmoothnessAssurance), Common.Analyses.SAM.Analysis)
        ' The current X range is captured before the charts are redrawn; only the comparison
        ' branch uses it, to widen the shared zoom range.
        Dim minx As Double = ucResults.chartResults.ChartEx.ChartArea.AxisX.Min
        Dim maxx As Double = ucResults.chartResults.ChartEx.ChartArea.AxisX.Max

        If (analysis.Analyzed) Then

            ' BeginUpdate and EndUpdate bracket the data source swap and column setup so the grid
            ' repaints once.
            Me.ucResults.gdResults.BeginUpdate()
            ' The grid table uses vbCrLf as its separator, while the map tooltips and KML build
            ' the same table with vbTab.
            Me.ucResults.gdResults.DataSource = Common.Analyses.SAM.Tables.CreateResultsFixedTable(Me.analysis, vbCrLf, myItemNumber)
            Me.ucResults.GridView().PopulateColumns()
            ucResults.gdResults.UpdateColumnFormats()

            ' A ComparisonType of 0 means no comparison, so the comparison chart is hidden and the
            ' results control takes both layout rows.
            If analysis.ComparisonInputs.ComparisonType.GetValue() = 0 Then
                chartComparison.Visible = False
                tblLayout.SetRowSpan(ucResults, 2)
                Win.Analyses.SAM.Charts.DrawFixed(ucResults.chartResults.ChartEx, False, myItemNumber)
            Else
                tblLayout.SetRowSpan(ucResults, 1)
                chartComparison.Visible = True
                Win.Analyses.SAM.Charts.DrawFixed(ucResults.chartResults.ChartEx, False, myItemNumber)
                Win.Analyses.SAM.Charts.DrawComparison(Me.chartComparison.ChartEx, Me.analysis, myItemNumber, False)
                ' Example: a captured range of 0 to 500 and a comparison range of 10 to 600 reset
                ' the zoom history to 0 to 600.
                minx = Math.Min(minx, Me.chartComparison.ChartEx.ChartArea.AxisX.Min)
                maxx = Math.Max(maxx, Me.chartComparison.ChartEx.ChartArea.AxisX.Max)
                Me.chartComparison.ResetZoomHistory(minx, maxx)
            End If

            Me.ucResults.gdResults.EndUpdate()
            Me.ucResults.GridView.BestFitColumns()

            'Map
            If Me.Visible Then
                DrawMap()
            End If
        Else
            ' An analysis that has not been analyzed leaves both the results control and the
            ' comparison chart empty.
            Me.ucResults.Clear()
            chartComparison.Clear()
        End If

        ' Strings are refreshed on both the analyzed and the empty path.
        Me.ucResults.UpdateStrings()
        Me.chartComparison.UpdateStrings()
    End Sub

#Region "Map"

    Private Sub DrawMap()
        ' Re-initializes the results control with the route flag; the rest runs only when a map is
        ' loaded.
        ucResults.Initialize(True, Me.analysis.SelectedProfiles.HasRoutes(Common.Application.Project.Files), True)
        If ucResults.IsMapLoaded() = True Then
            ' Only the first selected profile is mapped.
            Dim exSel As ExpandedSelection = Me.analysis.SelectedProfiles(0).Expand(Me.analysis.FilesReadOnly)
            Dim segStta As SegmentStats
            Dim segStatb As SegmentStats
            Dim grindResultsFixeda As Common.Analyses.RQ.ResultsFixed
            Dim grindResultsFixedb As Common.Analyses.RQ.ResultsFixed
            ' Starts at 0 and advances for every segment, skipped ones included, so it indexes the
            ' second result set at the same position as the first.
            Dim grdIndex As Integer

            ' Earlier overlays and shape layers are removed so redrawing does not stack duplicate
            ' shapes.
            ucResults.objTelerikMap.ClearOverlays()
            ucResults.objTelerikMap.ShapeLayers.Clear()
            'Draw navigation gridlines
            MapUtils.AddNavigationItem(ucResults.objTelerikMap, exSel.File)

            'Draw results chart

            If Me.analysis.Analyzed Then

                Dim tooltipDataTemplate = ucResults.objTelerikMap.FindTemplate("SupplementalToolTip")

                ' Restores the zoom and center that the map handlers keep stored in the analysis.
                ucResults.objTelerikMap.SetView(Me.analysis.MapZoomLevel.GetValue(), Me.analysis.CenterLatitude.GetValue(), Me.analysis.CenterLongitude.GetValue())

                'Draw start/stop markers
                MapUtils.DrawStartStop(ucResults.objTelerikMap, exSel.File, exSel.Section)

                ' Blue marks segments within criteria and red marks segments that exceed them,
                ' matching the legend built below.
                Dim myershedStyle As New Telerik.Windows.Controls.Map.MapShapeFill With {.Stroke = Windows.Media.Brushes.RoyalBlue, .StrokeThickness = 6}
                Dim myershedHighlightStyle As New Telerik.Windows.Controls.Map.MapShapeFill With {.Stroke = Windows.Media.Brushes.Red, .StrokeThickness = 6}
                ' Thick black round caps, drawn below as zero-length lines at each route end, show
                ' as dots.
                Dim myCapStyle As New Telerik.Windows.Controls.Map.MapShapeFill With {.Stroke = Windows.Media.Brushes.Black, .StrokeThickness = 9, .StrokeEndLineCap = Windows.Media.PenLineCap.Round, .StrokeStartLineCap = Windows.Media.PenLineCap.Round}

                ' The three registered properties are filled for each segment and attached to its
                ' polyline together with the tooltip template.
                Dim manager = New Telerik.Windows.Controls.Map.ExtendedPropertySet
                manager.RegisterProperty("ToolLine1", "ToolLine1", GetType(String), String.Empty)
                manager.RegisterProperty("ToolLine2", "ToolLine2", GetType(String), String.Empty)
                manager.RegisterProperty("ToolLine3", "ToolLine3", GetType(List(Of String)), Nothing)

                'Add additional information
                Dim CaptionTab As DataTable
                ' Columns 0, 1, 3 and 5 supply the captions for start, stop, first value and
                ' second value.
                CaptionTab = Common.Analyses.SAM.Tables.CreateResultsFixedTable(Me.analysis, vbTab, myItemNumber)

                ' The False result set is always walked; the True set is read only when the
                ' analysis is grinded, at the same index.
                grindResultsFixeda = Me.analysis.Results.RQFixed(myItemNumber, False)
                If Me.analysis.Grinded = True Then
                    grindResultsFixedb = Me.analysis.Results.RQFixed(myItemNumber, True)
                End If
                For Each segStta In grindResultsFixeda.SegmentStats
                    Dim highlight As Boolean = False
                    Dim extraToolLine As New List(Of String)
                    ' Invalid or left-out segments get no shape but still advance grdIndex.
                    If segStta.Valid AndAlso Not segStta.LeaveOut Then
                        highlight = segStta.ExceedsThreshold
                        extraToolLine.Add(CaptionTab.Columns(3).Caption + ": " + segStta.Value.ToString())
                        If Me.analysis.Grinded Then
                            segStatb = grindResultsFixedb.SegmentStats(grdIndex)
                            extraToolLine.Add(CaptionTab.Columns(5).Caption + ": " + segStatb.Value.ToString())
                            ' When grinded, the second set's threshold result replaces the first
                            ' one's for the colour.
                            highlight = segStatb.ExceedsThreshold
                        End If

                        Dim segData = New Telerik.Windows.Controls.Map.ExtendedData(manager)

                        segData.SetValue("ToolLine1", My.Resources.Strings.LocationStart + vbTab + CaptionTab.Columns(0).Caption + ": " + Globals.LocationValueToText(exSel.File, segStta.StartIndex.GetValue()))
                        segData.SetValue("ToolLine2", My.Resources.Strings.LocationStop + vbTab + CaptionTab.Columns(1).Caption + ": " + Globals.LocationValueToText(exSel.File, segStta.StopIndex.GetValue()))
                        segData.SetValue("ToolLine3", extraToolLine)

                        ' Segments without route points get a tooltip record but no shape.
                        If segStta.Route.Count <> 0 Then
                            Dim polyData = New Telerik.Windows.Controls.Map.PolylineData()
                            polyData.BeginInit()
                            polyData.Points = New Telerik.Windows.Controls.Map.LocationCollection()
                            For Each currentPoint In segStta.Route
                                ' Location takes latitude then longitude, so each route point's Y
                                ' comes before its X.
                                polyData.Points.Add(New Telerik.Windows.Controls.Map.Location(currentPoint.Y, currentPoint.X))
                            Next

                            If highlight Then
                                polyData.ShapeFill = myershedHighlightStyle
                            Else
                                polyData.ShapeFill = myershedStyle
                            End If
                            polyData.ExtendedData = segData
                            polyData.ToolTipTemplate = tooltipDataTemplate
                            polyData.EndInit()
                            ucResults.objTelerikMap.AddShape(polyData)

                            Dim MapFill2 = New Telerik.Windows.Controls.Map.LineData()
                            ' Point2 equals Point1, so the line has zero length and only its round
                            ' caps draw.
                            MapFill2.Point1 = New Telerik.Windows.Controls.Map.Location(segStta.Route.First.Y, segStta.Route.First.X)
                            MapFill2.Point2 = MapFill2.Point1
                            MapFill2.ShapeFill = myCapStyle
                            ' ZIndex 1 draws the end dots above the polyline.
                            MapFill2.ZIndex = 1

                            ucResults.objTelerikMap.AddShape(MapFill2)

                            Dim MapFill3 = New Telerik.Windows.Controls.Map.LineData()
                            MapFill3.Point1 = New Telerik.Windows.Controls.Map.Location(segStta.Route.Last.Y, segStta.Route.Last.X)
                            MapFill3.Point2 = MapFill3.Point1
                            MapFill3.ShapeFill = myCapStyle
                            MapFill3.ZIndex = 1

                            ucResults.objTelerikMap.AddShape(MapFill3)
                        End If
                    End If
                    grdIndex = 1 + grdIndex
                Next

                Dim items As New List(Of Tuple(Of System.Drawing.Color, String))
                ' The legend colours mirror the two stroke colours used for the segments.
                items.Add(New Tuple(Of System.Drawing.Color, String)(Drawing.Color.RoyalBlue, My.Resources.Strings.Within & ControlChars.Tab & My.Resources.Strings.Criteria))
                items.Add(New Tuple(Of System.Drawing.Color, String)(Drawing.Color.Red, My.Resources.Strings.Exceedance & ControlChars.CrLf & My.Resources.Strings.Criteria))

                ucResults.objTelerikMap.Legend = Utils.CreateLegend(New ObjectModel.ReadOnlyCollection(Of Tuple(Of System.Drawing.Color, String))(items))
            End If

        End If
    End Sub

    Private Sub WriteKML(project As ZaldaTix.Common.Project, stream As System.IO.Stream)

        Dim sbKMLString As New System.Text.StringBuilder
        Dim CaptionTab As System.Data.DataTable

        'ensure proper formats
        CaptionTab = Common.Analyses.SAM.Tables.CreateResultsFixedTable(Me.analysis, vbTab, myItemNumber)
        Dim wrtr As System.Xml.XmlWriter

        wrtr = Reports.KML.CreateXmlWriter(stream)
        Dim exSel As Common.ExpandedSelection = Me.analysis.SelectedProfiles(0).Expand(Me.analysis.FilesReadOnly)

        Dim grindResultsFixeda As Common.Analyses.RQ.ResultsFixed
        Dim grindResultsFixedb As Common.Analyses.RQ.ResultsFixed
        Dim segStta As SegmentStats
        Dim segStatb As SegmentStats
        Dim grindDiff As Boolean

        grindResultsFixeda = Me.analysis.Results.RQFixed(myItemNumber, False)
        ' Both result sets are fetched, but the True set is indexed only when the analysis is
        ' grinded.
        grindResultsFixedb = Me.analysis.Results.RQFixed(myItemNumber, True)

        With wrtr
            ' Writes Document, then a folder for the selection with start and stop points, then a
            ' nested fixed-interval folder holding one placemark per segment.
            .WriteStartElement("Document")
            .WriteElementString("name", project.Title)
            .WriteElementString("open", "1")

            'Color(AABBGGRR) BBGGRR - color, AA - transparency
            Reports.KML.WriteStyle(wrtr, "myershed", Drawing.Color.LightSkyBlue, 6)
            ' The placemarks refer to these two styles by id through styleUrl with a "#" prefix.
            Reports.KML.WriteStyle(wrtr, "myershedHighlight", Drawing.Color.SandyBrown, 6)

            'Write start/stop point for selection
            .WriteStartElement("Folder")
            .WriteElementString("name", exSel.Title)
            .WriteElementString("open", "1")
            Reports.KML.WriteSectionStartStop(wrtr, exSel.Section)

            'Start writing results                
            .WriteStartElement("Folder")
            .WriteElementString("name", My.Resources.Strings.FixedInterval)

            Dim i As Integer
            For i = 0 To grindResultsFixeda.SegmentStats.Count - 1
                grindDiff = False
                ' The builder is reused for each segment, so it is emptied before the description
                ' is built.
                sbKMLString.Clear()

                segStta = grindResultsFixeda.SegmentStats(i)
                If segStta.Valid AndAlso Not segStta.LeaveOut Then
                    .WriteStartElement("Placemark")
                    ' The placemark name is the location label followed by the start and stop
                    ' locations joined by " - ".
                    .WriteElementString("name", Common.Application.Project.LocationText() + ": " +
                                        Globals.LocationValueToText(exSel.File, segStta.StartIndex.GetValue()) + " - " +
                                        Globals.LocationValueToText(exSel.File, segStta.StopIndex.GetValue()))


                    sbKMLString.AppendLine(CaptionTab.Columns(3).Caption + ": " + segStta.Value.ToString())
                    If Me.analysis.Grinded Then
                        segStatb = grindResultsFixedb.SegmentStats(i)
                        grindDiff = segStatb.ExceedsThreshold
                        sbKMLString.AppendLine(CaptionTab.Columns(5).Caption + ": " + segStatb.Value.ToString())
                    Else
                        ' Without grinding, the colour comes from the first set's own threshold
                        ' result.
                        grindDiff = segStta.ExceedsThreshold
                    End If

                    If grindDiff Then
                        .WriteElementString("styleUrl", "#myershedHighlight")
                        ' Exceeding segments are visible when the file opens and all others start
                        ' hidden.
                        .WriteElementString("visibility", "1")
                    Else
                        .WriteElementString("styleUrl", "#myershed")
                        .WriteElementString("visibility", "0")
                    End If

                    .WriteElementString("description", sbKMLString.ToString)
                    .WriteStartElement("LineString")
                    .WriteAttributeString("extrude", "1")
                    .WriteStartElement("coordinates")

                    For Each currentPoint As Windows.Point In grindResultsFixeda.SegmentStats(i).Route
                        ' KML coordinates are longitude,latitude,altitude tuples separated by
                        ' spaces; the invariant culture keeps "." as the decimal mark in any
                        ' locale.
                        .WriteValue(currentPoint.X.ToString(System.Globalization.CultureInfo.InvariantCulture) + "," + currentPoint.Y.ToString(System.Globalization.CultureInfo.InvariantCulture) + ",0 ")
                    Next

                    .WriteEndElement() 'coordinates
                    .WriteEndElement() 'LineString
                    .WriteEndElement() 'placemark
                End If
            Next
            .WriteEndElement() 'folder fixed
        End With

        ' These closes match the selection folder and the Document element opened above.
        wrtr.WriteEndElement() 'folder section
        wrtr.WriteEndElement() 'document
        wrtr.WriteEndElement()
        ' Closing the writer flushes the remaining XML into the stream.
        wrtr.Close()
    End Sub
#End Region

#Region "Visible"
    ''' <summary>
    ''' Marks the control hidden, then clears the legend, detaches the four map handlers and the
    ''' map, and removes the print handler.
    ''' </summary>
    Friend Overrides Sub Hide()

        Me.Visible = False

        If ucResults.IsMapLoaded() Then
            ucResults.objTelerikMap.Legend = Nothing

            'Map
            RemoveHandler ucResults.objTelerikMap.MapCenterChanged, AddressOf Map_MapCenterChanged
            RemoveHandler ucResults.objTelerikMap.ExportToKML, AddressOf Map_ExportToKML
            RemoveHandler ucResults.objTelerikMap.ExportToKMZ, AddressOf Map_ExportToKMZ
            RemoveHandler ucResults.objTelerikMap.ZoomChanged, AddressOf Map_ZoomChanged

            ucResults.DetachMap()
        End If

        RemoveHandler ucResults.chartResults.DrawChartForPrinting, AddressOf chartResults_DrawChartForPrinting
    End Sub

    ''' <summary>
    ''' Draws the map before attaching the map handlers, so view changes raised while drawing are
    ''' not written back to the analysis.
    ''' </summary>
    Friend Overrides Sub Show()

        DrawMap()

        'Map
        If ucResults.IsMapLoaded() Then
            'Map
            AddHandler ucResults.objTelerikMap.MapCenterChanged, AddressOf Map_MapCenterChanged
            AddHandler ucResults.objTelerikMap.ExportToKML, AddressOf Map_ExportToKML
            AddHandler ucResults.objTelerikMap.ExportToKMZ, AddressOf Map_ExportToKMZ
            AddHandler ucResults.objTelerikMap.ZoomChanged, AddressOf Map_ZoomChanged
        End If

        ' Printing the results chart redraws it through chartResults_DrawChartForPrinting only
        ' while the control is shown.
        AddHandler ucResults.chartResults.DrawChartForPrinting, AddressOf chartResults_DrawChartForPrinting


        ' Visible is set last, so only later UpdateData calls draw the map themselves.
        Me.Visible = True
    End Sub
#End Region

    ''' <summary>
    ''' Rebuilds grid, charts and map with the stored item number, so UpdateData must already have
    ''' run once.
    ''' </summary>
    Friend Overrides Sub UpdateLanguage()
        UpdateData(myItemNumber)
        Me.ucResults.UpdateStrings()
        Me.chartComparison.UpdateStrings()
    End Sub
End Class
End Namespace
