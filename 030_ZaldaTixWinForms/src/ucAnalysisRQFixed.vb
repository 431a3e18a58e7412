' Shows the fixed-interval ride-quality results of one analysis as a chart, a data table and, when
' a WPF host is available and the selected profiles have routes, a map of segments coloured by
' pass or fail; it can also export the segments as KML or KMZ. After the analysis is assigned,
' UpdateData rebuilds the profile dropdown and settles on a selected file key. LoadResults then
' draws the chart and table for that key and, while the control is visible, rebuilds the map. Show
' and Hide attach and detach the chart-printing and map handlers. Map pan and zoom are written
' back into the analysis so that later redraws restore the same view.
Imports LORDATIX
Imports System.IO
Imports ZaldaTix.Common
Imports LORDATIX.Units
Imports System.Text
Imports System.Data
Imports ZaldaTix.Common.Analyses.RQ
Imports LORDATIX.Profiles
Imports LORDATIX.Profiles.IO
Imports LORDATIX.UI.Win
Imports ZaldaTix.Reports.Analyses.RQ
Imports Telerik.Windows.Controls.Map
Imports System.Windows
Imports ZaldaTix.WinForms.MapUtils
''' <summary>
''' State is only the assigned analysis and a ready flag; every drawing call reads the selected file
''' key stored in the analysis rather than keeping its own copy.
''' </summary>
Friend NotInheritable Class ucAnalysisRQFixed

#Region "Properties"

    ''' <summary>
    ''' The analysis driving this UI item.
    ''' </summary>
    ''' <value>A valid <see cref="Analysis"/> object or Nothing.</value>
    Friend WriteOnly Property Analysis() As ZaldaTix.Common.Analyses.RQ.Analysis
        Set(ByVal aoValue As ZaldaTix.Common.Analyses.RQ.Analysis)
            ' Only stores the reference; nothing is redrawn until UpdateData is called.
            moAnalysis = aoValue
        End Set
    End Property
    ''' <summary>
    ''' Set to Nothing by ClearData. Only the map center and zoom handlers test it for Nothing, so
    ''' UpdateData, LoadResults and the drawing and export paths all need an analysis assigned
    ''' first.
    ''' </summary>
    Private Property moAnalysis As ZaldaTix.Common.Analyses.RQ.Analysis
    ''' <summary>
    ''' Its Ready flag gates ddProfile_SelectedIndexChanged, so selection changes made while the
    ''' dropdown is being rebuilt do not write the key or reload results.
    ''' </summary>
    Private ReadOnly Property moStatus() As New Status
#End Region


#Region "New"

    Friend Sub New()

        ' This call is required by the Windows Form Designer.
        Me.InitializeComponent()
        ' Starts without a map (second argument False, as in the no-route branch of
        ' InitializeMap); the map is created later by InitializeMap when routes exist.
        ucResults.Initialize(True, False, True)
        ucResults.Chart.InteractionEnabled = False
        ucResults.Chart.ShowLogScale = False
        ucResults.Chart.ShowNavControls = False
        ucResults.Chart.ShowSync = False
    End Sub

#End Region

#Region "Public Methods"

    ''' <summary>
    ''' Mirrors Show: once the handlers are removed, a hidden control no longer redraws for printing
    ''' or writes map moves into the analysis. The map is detached only if one was created.
    ''' </summary>
    Friend Sub Hide()
        Me.Visible = False
        RemoveHandler ucResults.Chart.DrawChartForPrinting, AddressOf Chart_DrawChartForPrinting
        If (ucResults.HasMap) Then
            RemoveHandler ucResults.Map.ZoomChanged, AddressOf Map_ZoomChanged
            RemoveHandler ucResults.Map.MapCenterChanged, AddressOf Map_MapCenterChanged
            RemoveHandler ucResults.Map.ExportToKML, AddressOf Map_ExportToKML
            RemoveHandler ucResults.Map.ExportToKMZ, AddressOf Map_ExportToKMZ
            ucResults.Map.Legend = Nothing
            ucResults.DetachMap()
        End If
    End Sub

    ''' <summary>
    ''' InitializeMap must run first because DrawMap exits when no map exists.
    ''' </summary>
    Friend Sub Show()
        InitializeMap()
        If Wpf.WpfHost.IsAvailable Then DrawMap()

        AddHandler ucResults.Chart.DrawChartForPrinting, AddressOf Chart_DrawChartForPrinting
        Me.Visible = True
    End Sub

    ''' <summary>
    ''' Drops the analysis reference, so UpdateData cannot run again until a new analysis is
    ''' assigned.
    ''' </summary>
    Friend Sub ClearData()
        moAnalysis = Nothing
        ucResults.Clear()
    End Sub

    Friend Sub UpdateData()
        Dim lsSelectedFile As String = moAnalysis.SelectedFixedResultKey.GetValue
        ' Ready is kept False until the end so that clearing, refilling and selecting dropdown
        ' items does not trigger a second LoadResults.
        moStatus.Ready = False
        ddProfile.Properties.BeginUpdate()
        ddProfile.Properties.Items.Clear()

        For Each lsKey As String In moAnalysis.SelectedProfiles.FileKeys
            ' Each item shows the project file's name, and its value is the file key that the
            ' selection handler stores.
            ddProfile.AddItem(Workspace.Project.Files(lsKey).Name, lsKey)
        Next

        ' With no stored key but existing results, the first selected profile becomes the default
        ' and is persisted. Example: the stored key is empty and ResultsFixed1 has two entries, so
        ' the first profile's file key is chosen and written back.
        If (lsSelectedFile.Length() = 0 AndAlso moAnalysis.CurrentRQIndex.ResultsFixed1.Count <> 0) Then
            lsSelectedFile = moAnalysis.SelectedProfiles(0).FileKey.GetValue
            moAnalysis.SelectedFixedResultKey.SetValue(lsSelectedFile)
        End If

        ddProfile.Properties.EndUpdate()
        ' Runs while Ready is still False, so the change event it raises is ignored.
        ddProfile.SetCurrentItem(lsSelectedFile)
        Me.ddProfile.AccessibilityObject.Name = ZaldaTix.Languages.Strings.Result

        ' Draws with the key just settled on; if the key is still empty the analysis is not
        ' treated differently here.
        LoadResults()

        ucResults.UpdateStrings()
        moStatus.Ready = True

    End Sub

#End Region

#Region "Methods"
    ''' <summary>
    ''' An analysis that has not been run only clears the results control. Otherwise the chart, the
    ''' table and, if visible, the map are all rebuilt for the current key.
    ''' </summary>
    Private Sub LoadResults()
        If Not moAnalysis.Analyzed Then
            ucResults.Clear()
            Exit Sub
        End If
        ' Draw chart and fill in data table
        If moAnalysis.RQIndex.GetValue() = RideQualityIndex.RN Then
            ' The RN index has its own chart routine. False marks the on-screen chart; the
            ' printing handler passes True for the same call.
            ZaldaTix.Reports.Analyses.RQ.Charts.DrawFixedRN(ucResults.Chart.Chart, moAnalysis.SelectedFixedResultKey.GetValue, False)
        Else
            ZaldaTix.Reports.Analyses.RQ.Charts.DrawFixed(ucResults.Chart.Chart, moAnalysis.SelectedFixedResultKey.GetValue, False)
        End If
        ' Axis ranges are recomputed for the new data, and interaction is switched off again after
        ' drawing.
        ucResults.Chart.UpdateDefaultAxisRanges(True)
        ucResults.Chart.InteractionEnabled = False

        ucResults.TableView.BeginUpdate()
        ' The screen table passes a line break as the last argument, while the map tooltip and the
        ' KML export build the same table with a space.
        ucResults.Table.DataSource = ZaldaTix.Reports.Analyses.RQ.RQGenerator.CreateResultsFixedTable(moAnalysis, moAnalysis.SelectedFixedResultKey.GetValue, ControlChars.CrLf)
        ucResults.TableView.PopulateColumns()
        ucResults.Table.UpdateColumnFormats()
        ucResults.TableView.BestFitColumns()
        ucResults.TableView.EndUpdate()

        ' A hidden control skips the map; Show draws it when the control is displayed.
        If (Me.Visible = True) Then
            InitializeMap()
            If Wpf.WpfHost.IsAvailable Then DrawMap()
        End If


    End Sub
    Private Sub InitializeMap()
        ' A map is used only when the WPF host exists and at least one selected profile has a
        ' route; otherwise the results control is re-initialised without one.
        If Wpf.WpfHost.IsAvailable AndAlso moAnalysis.SelectedProfiles.HasRoutes(Workspace.Project.Files) Then
            ' The handlers are attached only when the map is first created, so repeated calls do
            ' not attach them twice.
            If Not ucResults.HasMap Then
                ucResults.Initialize(True, True, True)

                AddHandler ucResults.Map.ZoomChanged, AddressOf Map_ZoomChanged
                AddHandler ucResults.Map.MapCenterChanged, AddressOf Map_MapCenterChanged
                AddHandler ucResults.Map.ExportToKML, AddressOf Map_ExportToKML
                AddHandler ucResults.Map.ExportToKMZ, AddressOf Map_ExportToKMZ
            End If
        Else
            ucResults.Initialize(True, False, True)
        End If

    End Sub

    ''' <summary>
    ''' Overlays and navigation items are cleared on every call so redraws do not stack shapes.
    ''' Navigation items are added even before the analysis has run.
    ''' </summary>
    Private Sub DrawMap()
        If Not ucResults.HasMap Then
            Exit Sub
        End If

        ucResults.Map.ClearOverlays()
        ucResults.Map.NavigationItems.Clear()
        AddNavigationItems(ucResults.Map, moAnalysis.SelectedProfiles)

        If Not moAnalysis.Analyzed Then
            Exit Sub
        End If
        ' Without a selected file there are no segments to draw, so only the navigation items
        ' remain.
        If moAnalysis.SelectedFixedResultKey.Length = 0 Then
            Exit Sub
        End If


        ' One tooltip template, found by name, is shared by every segment polyline.
        Dim loTooltipTemplate As DataTemplate = ucResults.Map.FindTemplate("RQFixedTooltip")

        ' Restores the view from the zoom and center that Map_ZoomChanged and Map_MapCenterChanged
        ' keep stored in the analysis.
        ucResults.Map.SetView(moAnalysis.MapZoomLevel.GetValue, moAnalysis.CenterLatitude.GetValue, moAnalysis.CenterLongitude.GetValue)
        ' All selected profiles on the selected file. The first one supplies the section and the
        ' segment count; when there is more than one, each contributes its own value per segment.
        Dim loSelections As IEnumerable(Of SelectedProfile) = moAnalysis.SelectedProfiles.Where(Function(aoSelection As SelectedProfile) aoSelection.FileKey.GetValue = moAnalysis.SelectedFixedResultKey.GetValue)
        Dim loFile As DataFile = Workspace.Project.Files(moAnalysis.SelectedFixedResultKey.GetValue)
        DrawStartStop(Me.ucResults.Map, loFile, loSelections.First.Expand(moAnalysis.FilesReadOnly).Section)
        ' Blue marks passed segments and red marks failed ones, matching the legend. The thick
        ' black round-capped fill draws endpoint dots.
        Dim lkFillpassed As New MapShapeFill() With {.Stroke = Media.Brushes.Blue, .StrokeThickness = 4}
        Dim lkFillfailed As New MapShapeFill() With {.Stroke = Media.Brushes.Red, .StrokeThickness = 4}
        Dim lkPoints As New MapShapeFill() With {.Stroke = Media.Brushes.Black, .StrokeThickness = 8, .StrokeEndLineCap = Media.PenLineCap.Round, .StrokeStartLineCap = Media.PenLineCap.Round}
        ' The table is used only for column captions and is disposed when drawing ends.
        Using loResultsTable As DataTable = RQGenerator.CreateResultsFixedTable(moAnalysis, moAnalysis.SelectedFixedResultKey.GetValue, " ")
            ' Each segment's tooltip data has three fields: a start text, a stop text and a list
            ' of value lines.
            Dim loESP As New ExtendedPropertySet
            loESP.RegisterProperty("start", "start", GetType(String), String.Empty)
            loESP.RegisterProperty("stop", "stop", GetType(String), String.Empty)
            loESP.RegisterProperty("values", "values", GetType(List(Of String)), Nothing)

            ' The segment count comes from the first selection's ResultsFixed1; the other result
            ' sets and selections are indexed with the same position.
            For liPnt As Integer = 0 To moAnalysis.CurrentRQIndex.ResultsFixed1(loSelections.First.Key).SegmentStats.Count - 1
                Dim lbFailed As Boolean = False
                Dim loTooltipValues As New List(Of String)
                Dim loSegmentStats As SegmentStats = moAnalysis.CurrentRQIndex.ResultsFixed1(loSelections.First.Key).SegmentStats(liPnt)

                'Fill the tooltip extended data
                If loSegmentStats.Valid = True AndAlso loSegmentStats.LeaveOut = False Then
                    Dim loESD As New ExtendedData(loESP)
                    loESD.SetValue("start", loResultsTable.Columns(0).Caption + ": " + Reports.Utils.LocationValueToText(loFile, loSegmentStats.StartIndex.GetValue))
                    loESD.SetValue("stop", loResultsTable.Columns(1).Caption + ": " + Reports.Utils.LocationValueToText(loFile, loSegmentStats.StopIndex.GetValue))
                    Dim liColStart As Integer
                    ' Value columns start at 7 when the table has a StartLatitude column, and at 3
                    ' otherwise.
                    If loResultsTable.Columns.Contains("StartLatitude") Then
                        liColStart = 7
                    Else
                        liColStart = 3
                    End If

                    ' With one selection, up to three result sets for the same profile are shown,
                    ' using columns liColStart to liColStart+2. If any of them exceeds its
                    ' threshold, the segment is marked failed.
                    If loSelections.Count = 1 Then
                        If loSegmentStats.ExceedsThreshold = True Then
                            lbFailed = True
                        End If
                        loTooltipValues.Add(loResultsTable.Columns(liColStart).Caption + ": " + loSegmentStats.Value.ToString)
                        If moAnalysis.CurrentRQIndex.ResultsFixed2.Count <> 0 Then
                            Dim loSegmentStats2 As SegmentStats = moAnalysis.CurrentRQIndex.ResultsFixed2(loSelections.First.Key).SegmentStats(liPnt)
                            If loSegmentStats2.ExceedsThreshold Then
                                lbFailed = True
                            End If
                            loTooltipValues.Add(loResultsTable.Columns(liColStart + 1).Caption + ": " + loSegmentStats2.Value.ToString)
                        End If
                        If moAnalysis.CurrentRQIndex.ResultsFixed3.Count <> 0 Then
                            Dim loSegmentStats3 As SegmentStats = moAnalysis.CurrentRQIndex.ResultsFixed3(loSelections.First.Key).SegmentStats(liPnt)
                            If loSegmentStats3.ExceedsThreshold Then
                                lbFailed = True
                            End If
                            loTooltipValues.Add(loResultsTable.Columns(liColStart + 2).Caption + ": " + loSegmentStats3.Value.ToString)
                        End If
                    Else
                        ' With several selections, ResultsFixed1 of each selection fills
                        ' consecutive columns. Example: two selections and no StartLatitude column
                        ' use columns 3 and 4. If either one exceeds its threshold, the segment
                        ' fails.
                        For Each loSelection As SelectedProfile In loSelections
                            loSegmentStats = moAnalysis.CurrentRQIndex.ResultsFixed1(loSelection.Key).SegmentStats(liPnt)
                            If loSegmentStats.ExceedsThreshold = True Then
                                lbFailed = True
                            End If
                            loTooltipValues.Add(loResultsTable.Columns(liColStart).Caption + ": " + loSegmentStats.Value.ToString)
                            liColStart += 1
                        Next
                    End If
                    ' After the multi-selection loop, loSegmentStats refers to the last selection,
                    ' so its route is the one drawn below.
                    loESD.SetValue("values", loTooltipValues)

                    ' A segment with an empty route gets no shape; the start and end dots below
                    ' also depend on the route having points.
                    If (loSegmentStats.Route.Count <> 0) Then
                        Dim loPolyLine As New PolylineData
                        loPolyLine.BeginInit()
                        loPolyLine.Points = New LocationCollection
                        For Each loPnt As PointD In loSegmentStats.Route
                            ' Location takes latitude first, so Y is latitude and X is longitude.
                            loPolyLine.Points.Add(New Location(loPnt.Y, loPnt.X))
                        Next

                        If lbFailed = True Then
                            loPolyLine.ShapeFill = lkFillfailed
                        Else
                            loPolyLine.ShapeFill = lkFillpassed
                        End If
                        loPolyLine.ExtendedData = loESD
                        loPolyLine.ToolTipTemplate = loTooltipTemplate
                        loPolyLine.EndInit()
                        ucResults.Map.AddShape(loPolyLine)

                        'Draw start and stop points
                        Dim loLine As New LineData()
                        ' A zero-length line with thick round caps renders as a dot. ZIndex 1 is
                        ' set on the dots and not on the polylines.
                        loLine.Point1 = New Location(loSegmentStats.Route.First.Y, loSegmentStats.Route.First.X)
                        loLine.Point2 = loLine.Point1
                        loLine.ShapeFill = lkPoints
                        loLine.ZIndex = 1
                        ucResults.Map.AddShape(loLine)

                        loLine = New LineData()
                        loLine.Point1 = New Location(loSegmentStats.Route.Last.Y, loSegmentStats.Route.Last.X)
                        loLine.Point2 = loLine.Point1
                        loLine.ShapeFill = lkPoints
                        loLine.ZIndex = 1
                        ucResults.Map.AddShape(loLine)
                    End If
                End If
            Next
        End Using
        'Legend
        Dim loLegendItems As New List(Of Tuple(Of System.Drawing.Color, String))
        ' The legend always has these two entries, whatever segments were drawn.
        loLegendItems.Add(New Tuple(Of System.Drawing.Color, String)(drawing.Color.Blue, "Segment passed"))
        loLegendItems.Add(New Tuple(Of System.Drawing.Color, String)(drawing.Color.Red, "Segment failed"))
        ucResults.Map.Legend = Utils.CreateLegend(New ObjectModel.ReadOnlyCollection(Of Tuple(Of System.Drawing.Color, String))(loLegendItems))

    End Sub
#End Region

#Region "Events"
    Private Sub ddProfile_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ddProfile.SelectedIndexChanged
        ' Ignored while UpdateData is rebuilding the list. Otherwise the chosen key is persisted
        ' and the results are reloaded.
        If moStatus.Ready Then
            Dim loCombo As DXComboBox3 = CType(sender, DXComboBox3)
            moAnalysis.SelectedFixedResultKey.SetValue(loCombo.SelectedStringItem.Value)
            LoadResults()
        End If
    End Sub
    Private Sub Map_ExportToKML(ByVal asFile As String)
        ' The KML helper owns the file or archive, and WriteKML writes the content into the stream
        ' it supplies.
        Reports.KML.ToKML(Workspace.Project, asFile, AddressOf WriteKML)
    End Sub

    Private Sub Map_ExportToKMZ(ByVal asFile As String)
        ' Same content as the KML export, packed through the KMZ helper.
        Reports.KML.ToKMZ(Workspace.Project, asFile, AddressOf WriteKML)
    End Sub
#End Region


#Region "Event Handlers"

    Private Sub Map_MapCenterChanged(ByVal afLongitude As Double, ByVal afLatitude As Double)
        ' Stored so that DrawMap can restore the center on its next redraw.
        If moAnalysis IsNot Nothing Then
            moAnalysis.CenterLatitude.SetValue(afLatitude)
            moAnalysis.CenterLongitude.SetValue(afLongitude)
        End If
    End Sub

    Private Sub Map_ZoomChanged(ByVal aiLevel As Integer)
        ' Writes only when the level actually changed, which avoids redundant writes into the
        ' analysis.
        If moAnalysis IsNot Nothing AndAlso aiLevel <> moAnalysis.MapZoomLevel.GetValue Then
            moAnalysis.MapZoomLevel.SetValue(aiLevel)
        End If
    End Sub

    Private Sub ucResults_FileNameRequested(ByRef asPath As String) Handles ucResults.FileNameRequested
        ' The default export name is made of the project title, the selected file's name, the
        ' analysis name and the fixed interval type, joined by " - ".
        asPath = Workspace.Project.Title + " - " + Workspace.Project.Files(moAnalysis.SelectedFixedResultKey.GetValue).Name + " - " + ZaldaTix.Languages.Strings.AnalysisRideQuality & " - " & RQIntervalType.ToString(RQIntervalType.eRQIntervalType.Fixed)
    End Sub

    ''' <summary>
    ''' Draws printer quality chart when the chart control requests a chart to be drawn for printing.
    ''' </summary>
    ''' <param name="aoChart">A ChartEx object to draw the printer quality chart.</param>
    Private Sub Chart_DrawChartForPrinting(ByVal aoChart As ChartEx)
        ' Same choice as in LoadResults, but True selects the printer-quality drawing on the chart
        ' that the control supplies.
        If (moAnalysis.RQIndex.GetValue = RideQualityIndex.RN) Then
            Reports.Analyses.RQ.Charts.DrawFixedRN(aoChart, moAnalysis.SelectedFixedResultKey.GetValue, True)
        Else
            Reports.Analyses.RQ.Charts.DrawFixed(aoChart, moAnalysis.SelectedFixedResultKey.GetValue, True)
        End If


    End Sub

#End Region

#Region "Kml"
    ''' <summary>
    ''' Writes a Document element holding a red "defect" style and one Folder per selected file key.
    ''' Each folder contains the section start and stop, a fixed-interval subfolder and the file's
    ''' events.
    ''' </summary>
    Private Sub WriteKML(ByVal aoProject As ZaldaTix.Common.Project, ByVal aoStream As System.IO.Stream)
        Dim loXML As Xml.XmlWriter = Reports.KML.CreateXmlWriter(aoStream)
        loXML.WriteStartElement("Document")
        loXML.WriteElementString("name", aoProject.Title)
        loXML.WriteElementString("open", "1")
        Reports.KML.WriteStyle(loXML, "defect", Drawing.Color.Red, 6)

        For Each lsKey As String In moAnalysis.SelectedProfiles.FileKeys
            Dim loFile As DataFile = aoProject.Files(lsKey)
            loXML.WriteStartElement("Folder")
            loXML.WriteElementString("name", loFile.Name)
            ' The section is the one recorded for this file in the selected profiles, not
            ' necessarily the file's first section.
            Reports.KML.WriteSectionStartStop(loXML, loFile.Sections(moAnalysis.SelectedProfiles.GetSectionKey(lsKey)))

            CreateFixedIntervalKML(loXML, loFile)

            Reports.KML.WriteEvents(loXML, loFile)

            loXML.WriteEndElement()
        Next
        loXML.WriteEndElement()
        loXML.WriteEndElement()
        loXML.Close()
    End Sub
    ''' <summary>
    ''' Writes a folder of one Placemark line per valid segment, styled by pass or fail. Nothing is
    ''' written if the file has no selection or its first selection has no ResultsFixed1.
    ''' ResultsFixed2 and ResultsFixed3 are optional and stay Nothing when absent.
    ''' </summary>
    Private Sub CreateFixedIntervalKML(ByVal aoWriter As Xml.XmlWriter, ByVal aoFile As DataFile)
        Dim lbFailed As Boolean
        Dim loRoutes As IEnumerable(Of ZaldaTix.Common.SelectedProfile) = moAnalysis.SelectedProfiles.Where(Function(aoSelection As ZaldaTix.Common.SelectedProfile) aoSelection.FileKey.GetValue = aoFile.Key.GetValue)
        If loRoutes.Any = False Then
            Exit Sub
        End If
        Dim loResults As Common.Analyses.RQ.ResultsFixed = Nothing
        If Not moAnalysis.CurrentRQIndex.ResultsFixed1.TryGetValue(loRoutes(0).Key, loResults) Then
            Exit Sub
        End If
        Dim loResultsFixed2 As Common.Analyses.RQ.ResultsFixed = Nothing
        moAnalysis.CurrentRQIndex.ResultsFixed2.TryGetValue(loRoutes(0).Key, loResultsFixed2)
        Dim loResultsFixed3 As Common.Analyses.RQ.ResultsFixed = Nothing
        moAnalysis.CurrentRQIndex.ResultsFixed3.TryGetValue(loRoutes(0).Key, loResultsFixed3)

        aoWriter.WriteStartElement("Folder")
        ' When the threshold has a unit, the unit's short name in parentheses is appended to the
        ' folder name.
        If moAnalysis.CurrentRQIndex.FixedThreshold.HasUnits = True Then
            aoWriter.WriteElementString("name", ZaldaTix.Languages.Strings.FixedInterval + moAnalysis.CurrentRQIndex.FixedThreshold.Unit.ToString(UnitFormat.ShortNameSpaceAndParantheses))
        Else
            aoWriter.WriteElementString("name", ZaldaTix.Languages.Strings.FixedInterval)
        End If

        ' The placemarks below refer to these styles as #failed and #passed.
        Reports.KML.WriteStyle(aoWriter, "failed", System.Drawing.Color.Red, 6)
        Reports.KML.WriteStyle(aoWriter, "passed", System.Drawing.Color.Blue, 6)

        Dim loScoring As New Text.StringBuilder

        'Build the detail table for each segment
        'Iterate for each segment location
        Dim lrSegmentStats As SegmentStats
        Using loResultsTable As DataTable = RQGenerator.CreateResultsFixedTable(moAnalysis, aoFile.Key.GetValue, " ")
            For liPnt As Integer = 0 To loResults.SegmentStats.Count - 1
                lbFailed = False
                ' The builder is reused, so it is cleared before each segment collects its
                ' description lines.
                loScoring.Clear()

                If liPnt < loResults.SegmentStats.Count Then
                    lrSegmentStats = loResults.SegmentStats(liPnt)

                    ' Skipped segments get no Placemark at all, as on the map.
                    If lrSegmentStats.Valid = True AndAlso lrSegmentStats.LeaveOut = False Then
                        Dim lrRouteSegmentStats As SegmentStats

                        aoWriter.WriteStartElement("Placemark")
                        Dim lsValue As String = Reports.Utils.LocationValueToText(aoFile, lrSegmentStats.StartIndex.GetValue) + " to " + Reports.Utils.LocationValueToText(aoFile, lrSegmentStats.StopIndex.GetValue)

                        aoWriter.WriteElementString("name", lsValue)

                        Dim liColStart As Integer
                        ' Same column offset rule as DrawMap: 7 when latitude columns exist, 3
                        ' otherwise.
                        If loResultsTable.Columns.Contains("StartLatitude") Then
                            liColStart = 7
                        Else
                            liColStart = 3
                        End If

                        If loRoutes.Count = 1 Then
                            If lrSegmentStats.ExceedsThreshold = True Then
                                lbFailed = True
                            End If
                            loScoring.AppendLine(loResultsTable.Columns(liColStart).Caption + ": " + lrSegmentStats.Value.ToString)
                            ' Result sets 2 and 3 are used only when they exist and have an entry
                            ' at this position.
                            If Not loResultsFixed2 Is Nothing AndAlso liPnt < loResultsFixed2.SegmentStats.Count Then
                                Dim lrTempSegmentStats2 As SegmentStats = loResultsFixed2.SegmentStats(liPnt)
                                If lrTempSegmentStats2.ExceedsThreshold = True Then
                                    lbFailed = True
                                End If
                                loScoring.AppendLine(loResultsTable.Columns(liColStart + 1).Caption + ": " + lrTempSegmentStats2.Value.ToString)
                            End If

                            If Not loResultsFixed3 Is Nothing AndAlso liPnt < loResultsFixed3.SegmentStats.Count Then
                                Dim lrTempSegmentStats3 As SegmentStats = loResultsFixed3.SegmentStats(liPnt)
                                If lrTempSegmentStats3.ExceedsThreshold = True Then
                                    lbFailed = True
                                End If
                                loScoring.AppendLine(loResultsTable.Columns(liColStart + 2).Caption + ": " + lrTempSegmentStats3.Value.ToString)
                            End If
                        Else
                            ' Each route adds one line from its own ResultsFixed1, at consecutive
                            ' columns.
                            For Each loRoute As ZaldaTix.Common.SelectedProfile In loRoutes
                                lrRouteSegmentStats = moAnalysis.CurrentRQIndex.ResultsFixed1(loRoute.Key).SegmentStats(liPnt)
                                If lrRouteSegmentStats.ExceedsThreshold = True Then
                                    lbFailed = True
                                End If
                                loScoring.AppendLine(loResultsTable.Columns(liColStart).Caption + ": " + lrRouteSegmentStats.Value.ToString)
                                liColStart += 1
                            Next
                        End If

                        If lbFailed = True Then
                            aoWriter.WriteElementString("styleUrl", "#failed")
                            aoWriter.WriteElementString("Snippet", "Segment exceeded threshold.")
                        Else
                            aoWriter.WriteElementString("styleUrl", "#passed")
                            aoWriter.WriteElementString("Snippet", "No defects in segment.")
                        End If
                        ' One "caption: value" line per value that was collected.
                        aoWriter.WriteElementString("description", loScoring.ToString)

                        aoWriter.WriteStartElement("LineString")
                        aoWriter.WriteElementString("tessellate", "1")
                        aoWriter.WriteStartElement("coordinates")

                        ' The route comes from the first selection's results. InvariantCulture
                        ' keeps '.' as the decimal separator. Each tuple is written as
                        ' longitude,latitude,0; for example X=4.5 and Y=52.1 give "4.5,52.1,0 ".
                        For Each loPnt As PointD In loResults.SegmentStats(liPnt).Route
                            aoWriter.WriteValue(loPnt.X.ToString(Globalization.CultureInfo.InvariantCulture) + "," + loPnt.Y.ToString(Globalization.CultureInfo.InvariantCulture) + ",0 ")
                        Next

                        ' Closes coordinates, LineString and Placemark, in that order.
                        aoWriter.WriteEndElement()
                        aoWriter.WriteEndElement()
                        aoWriter.WriteEndElement()
                    End If
                End If

            Next
            ' Closes the fixed-interval folder opened before the loop.
            aoWriter.WriteEndElement()
        End Using
    End Sub
#End Region

End Class
