' Shows continuous ride-quality results for the SmoothnessAssurance analysis in four views: a
' continuous chart inside ucResultsContinuous, an optional comparison chart, before- and
' after-grinding grids, and a map of deviation segments. UpdateData fetches the analysis from the
' workspace project and stores ItemNumber, ContinuousType and Comparisons. Printing, map drawing,
' KML writing and file naming all reuse those stored values. Show attaches the map and
' continuous-chart handlers and Hide detaches them, while the comparison-chart handlers stay
' attached for the life of the control. The two charts mirror each other's scroll, view and
' zoom-to-extent through paired handlers, and mbZooming stops each mirrored change from echoing
' back.
Option Strict On
Option Explicit On
Option Infer Off

Friend NotInheritable Class ucSAMContinuousResults
    Inherits IContentControl

    ''' <summary>
    ''' Re-entrancy flag, set while this control pushes a scroll or zoom change into the other
    ''' chart. Each sync handler checks it, so the event the other chart raises in response is
    ''' ignored instead of being mirrored back endlessly.
    ''' </summary>
    Private mbZooming As Boolean
    ''' <summary>
    ''' Assigned in UpdateData from the workspace project and set to Nothing in ClearData.
    ''' UpdateLanguage and the map handlers test it for Nothing before using it.
    ''' </summary>
    Private moAnalysis As Common.Analyses.SAM.Analysis
    ''' <summary>
    ''' Set together with ItemNumber and Comparisons in UpdateData. Together they select which
    ''' RQContinuous result every later draw, print and export call fetches.
    ''' </summary>
    Private Property ContinuousType As Common.eContinuousType
    Private Property ItemNumber As Common.Analyses.SAM.eSAMResultItemNumber
    Private Property Comparisons As IReadOnlyDictionary(Of Common.Analyses.SAM.SAMResultKey, Common.TGClass)

#Region "Charts"

#Region "Comparison Chart"
    ''' <summary>
    ''' Redraws the comparison into the chart supplied for printing. It passes True as the last
    ''' argument, where the on-screen drawing in UpdateData passes False.
    ''' </summary>
    Private Sub chartComparison_DrawChartForPrinting(aoChart As LORDATIX.UI.Win.ChartEx) Handles chartComparison.DrawChartForPrinting
        Reports.Analyses.SAM.Charts.DrawComparison(aoChart,
                                                     moAnalysis,
                                                     Comparisons,
                                                     True)
    End Sub

    ''' <summary>
    ''' Mirrors the comparison chart's horizontal scroll onto the continuous chart, but only while
    ''' sync is on. The flag keeps chartContinuous_ScrollXChanged from sending the value straight
    ''' back.
    ''' </summary>
    Private Sub chartComparison_ScrollXChanged(Value As Integer) Handles chartComparison.ScrollXChanged
        If chartComparison.SyncEnabled Then
            If Not mbZooming Then
                mbZooming = True
                ucResultsContinuous.Chart.SetScrollX(Value)
                mbZooming = False
            End If
        End If
    End Sub

    ''' <summary>
    ''' When sync is switched on, aligns the comparison chart's X range to the continuous chart's
    ''' current X range and keeps the comparison chart's own Y range. New sets SyncEnabled while
    ''' Ready is False, so nothing happens at that point. The flag stops the resulting ViewChanged
    ''' from being pushed back.
    ''' </summary>
    Private Sub chartComparison_SyncChanged() Handles chartComparison.SyncChanged
        If Ready AndAlso chartComparison.SyncEnabled Then
            mbZooming = True
            chartComparison.AddZoomLevel(ucResultsContinuous.Chart.Chart.ChartArea.AxisX.Min,
                                         ucResultsContinuous.Chart.Chart.ChartArea.AxisX.Max,
                                         chartComparison.Chart.ChartArea.AxisY.Min,
                                         chartComparison.Chart.ChartArea.AxisY.Max)
            mbZooming = False
        End If
    End Sub
    ''' <summary>
    ''' Only the horizontal range is shared. The continuous chart keeps its own Y minimum and
    ''' maximum, because the two charts plot different quantities.
    ''' </summary>
    Private Sub chartComparison_ViewChanged(afMinX As Double, afMaxX As Double) Handles chartComparison.ViewChanged
        If chartComparison.SyncEnabled Then
            If Not mbZooming Then
                mbZooming = True
                ucResultsContinuous.Chart.AddZoomLevel(afMinX,
                                                       afMaxX,
                                                       ucResultsContinuous.Chart.Chart.ChartArea.AxisY.Min,
                                                       ucResultsContinuous.Chart.Chart.ChartArea.AxisY.Max)
                mbZooming = False
            End If
        End If
    End Sub
    ''' <summary>
    ''' Hooked up with AddHandler in New rather than by a Handles clause. It resets the continuous
    ''' chart to full extent when the comparison chart does so.
    ''' </summary>
    Private Sub chartComparison_ZoomedToExtent(sender As Object,
                                               e As System.EventArgs)
        If chartComparison.SyncEnabled Then

            If Not mbZooming Then
                mbZooming = True
                ucResultsContinuous.Chart.ZoomToExtent()
                mbZooming = False
            End If
        End If
    End Sub
#End Region
#Region "SegmentContinuous Chart"
    ''' <summary>
    ''' Print handler for the continuous chart, attached only between Show and Hide. It fetches the
    ''' before-grinding (False) and after-grinding (True) results. If ContinuousType is neither long
    ''' nor short, nothing is drawn.
    ''' </summary>
    Private Sub chartContinuous_DrawChartForPrinting(aoChart As LORDATIX.UI.Win.ChartEx)
        Dim loResultsContinuous As Common.Analyses.RQ.ResultsContinuous = moAnalysis.Results.RQContinuous(ItemNumber, False, ContinuousType)
        Dim loResultsContinuous_AfterGrinding As Common.Analyses.RQ.ResultsContinuous = moAnalysis.Results.RQContinuous(ItemNumber, True, ContinuousType)
        If ContinuousType = Common.eContinuousType.LongContinuous Then
            Reports.Analyses.SAM.Charts.DrawContinuous(aoChart, True, moAnalysis, moAnalysis.SelectedLongContinuous, loResultsContinuous, loResultsContinuous_AfterGrinding)
        ElseIf ContinuousType = Common.eContinuousType.ShortContinuous Then
            Reports.Analyses.SAM.Charts.DrawContinuous(aoChart, True, moAnalysis, moAnalysis.SelectedShortContinuous, loResultsContinuous, loResultsContinuous_AfterGrinding)
        End If
    End Sub
    ''' <summary>
    ''' Mirrors scrolling in the other direction. The sync switch lives on chartComparison but
    ''' governs both directions. Mirroring is skipped when the comparison type is None, because
    ''' UpdateData hides the comparison chart in that case.
    ''' </summary>
    Private Sub chartContinuous_ScrollXChanged(Value As Integer)
        If chartComparison.SyncEnabled Then
            If moAnalysis.ComparisonInputs.ComparisonType.GetValue <> Common.Analyses.SAM.ComparisonType.eComparisonType.None Then
                If Not mbZooming Then
                    mbZooming = True
                    chartComparison.SetScrollX(Value)
                    mbZooming = False
                End If
            End If
        End If
    End Sub
    Private Sub chartContinuous_ViewChanged(afMinX As Double, afMaxX As Double)
        ' Painting of the comparison chart is suspended around the zoom change, so the chart
        ' redraws once with the final range instead of once per step.
        If chartComparison.SyncEnabled And moAnalysis.ComparisonInputs.ComparisonType.GetValue <> Common.Analyses.SAM.ComparisonType.eComparisonType.None Then
            If Not mbZooming Then
                mbZooming = True
                chartComparison.Chart.SuspendPainting()
                chartComparison.AddZoomLevel(afMinX,
                                             afMaxX,
                                             chartComparison.Chart.ChartArea.AxisY.Min,
                                             chartComparison.Chart.ChartArea.AxisY.Max)
                chartComparison.Chart.ResumePainting()
                mbZooming = False
            End If
        End If
    End Sub
    ''' <summary>
    ''' Zooms the comparison chart to its extent only when it is in use (comparison type not None)
    ''' and the change did not come from this control.
    ''' </summary>
    Private Sub chartContinuous_ZoomedToExtent(sender As Object, e As System.EventArgs)
        If chartComparison.SyncEnabled Then
            If Not mbZooming AndAlso
               moAnalysis.ComparisonInputs.ComparisonType.GetValue <> Common.Analyses.SAM.ComparisonType.eComparisonType.None Then
                mbZooming = True
                chartComparison.ZoomToExtent()
                mbZooming = False
            End If
        End If
    End Sub
#End Region
#End Region

#Region "Map"

    ''' <summary>
    ''' Saves the map center into the analysis, so that DrawMap's SetView restores the same view
    ''' next time.
    ''' </summary>
    Private Sub Map_MapCenterChanged(afLongitude As Double, afLatitude As Double)
        If Not moAnalysis Is Nothing Then
            moAnalysis.CenterLatitude.SetValue(afLatitude)
            moAnalysis.CenterLongitude.SetValue(afLongitude)
        End If

    End Sub

    ''' <summary>
    ''' The KML and KMZ exports both hand WriteKML to Reports.KML as the callback that writes the
    ''' document body into the output stream.
    ''' </summary>
    Private Sub Map_ExportToKML(asFile As String)
        Reports.KML.ToKML(Common.Workspace.Project, asFile, AddressOf WriteKML)
    End Sub
    Private Sub Map_ExportToKMZ(asFile As String)
        Reports.KML.ToKMZ(Common.Workspace.Project, asFile, AddressOf WriteKML)
    End Sub
    ''' <summary>
    ''' The zoom level is written only when it differs from the stored value, which avoids redundant
    ''' SetValue calls on every zoom event.
    ''' </summary>
    Private Sub Map_ZoomChanged(aiLevel As Integer)
        If Not moAnalysis Is Nothing Then
            If Not aiLevel = moAnalysis.MapZoomLevel.GetValue Then
                moAnalysis.MapZoomLevel.SetValue(aiLevel)
            End If
        End If
    End Sub
#End Region

    ''' <summary>
    ''' Builds the default file name from the project title, the short analysis-type name, the title
    ''' of the first selected profile and the continuous type. It needs moAnalysis set and at least
    ''' one selected profile.
    ''' </summary>
    Private Sub ucResultsContinuous_FileNameRequested(ByRef asFileName As String) Handles ucResultsContinuous.FileNameRequested
        asFileName = Common.Workspace.Project.Title & " - " &
                     Common.AnalysisType.ToShortString(Common.eAnalysisType.SmoothnessAssurance) & " - " &
                     moAnalysis.SelectedProfiles(0).Expand(moAnalysis.FilesReadOnly).Title & " - " &
                     Common.ContinuousType.ToString(ContinuousType)
    End Sub

    Friend Sub New()

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        ucResultsContinuous.Initialize(True, False, False)
        ' Ready is held False while SyncEnabled is set, so chartComparison_SyncChanged does not
        ' try to align charts before any data exists.
        Ready = False
        chartComparison.SyncEnabled = True

        Ready = True
        AddHandler chartComparison.ZoomedToExtent, AddressOf chartComparison_ZoomedToExtent

    End Sub

    ''' <summary>
    ''' Empties both charts and both grids and drops the analysis. After this, UpdateLanguage skips
    ''' its work until UpdateData runs again.
    ''' </summary>
    Public Overrides Sub ClearData()
        chartComparison.Clear()
        ucResultsContinuous.Clear()
        grdBefore.DataSource = Nothing
        grdAfter.DataSource = Nothing
        moAnalysis = Nothing
    End Sub

    ''' <summary>
    ''' Loads and draws everything for one result item and continuous type. Callers must run it
    ''' before Show, printing or export, because those paths read the values stored here.
    ''' </summary>
    Public Overloads Sub UpdateData(ByVal aiItemNumber As Common.Analyses.SAM.eSAMResultItemNumber, ByVal aiContinuousType As Common.eContinuousType, aComparisons As IReadOnlyDictionary(Of Common.Analyses.SAM.SAMResultKey, Common.TGClass))

        ItemNumber = aiItemNumber
        ContinuousType = aiContinuousType
        Comparisons = aComparisons
        ucResultsContinuous.Clear()
        chartComparison.Clear()
        ' The analysis is fetched from the project on every call, so results re-analyzed elsewhere
        ' are picked up.
        moAnalysis = CType(Common.Workspace.Project.Analyses(Common.eAnalysisType.SmoothnessAssurance), Common.Analyses.SAM.Analysis)
        ' If the analysis is not analyzed, the charts stay cleared, but the map and the strings
        ' are still refreshed below.
        If moAnalysis.Analyzed Then
            Dim lfMinX As Double
            Dim lfMaxX As Double
            Dim loResultsContinuous As Common.Analyses.RQ.ResultsContinuous = moAnalysis.Results.RQContinuous(ItemNumber, False, ContinuousType)
            Dim loResultsContinuousAfterGrinding As Common.Analyses.RQ.ResultsContinuous = moAnalysis.Results.RQContinuous(ItemNumber, True, ContinuousType)
            ' Stays Nothing for any continuous type other than long or short.
            Dim loRQContinuous As Common.Analyses.SAM.RideQualityInputs = Nothing
            If ContinuousType = Common.eContinuousType.LongContinuous Then
                loRQContinuous = moAnalysis.SelectedLongContinuous
            ElseIf ContinuousType = Common.eContinuousType.ShortContinuous Then
                loRQContinuous = moAnalysis.SelectedShortContinuous
            End If
            ' Regardless of continuous type we want to display the profile and locations.
            Reports.Analyses.SAM.Charts.DrawContinuous(ucResultsContinuous.Chart.Chart, False, moAnalysis, loRQContinuous, loResultsContinuous, loResultsContinuousAfterGrinding)
            ucResultsContinuous.Chart.InteractionEnabled = True

            ' Starts from the continuous chart's X range. It is widened below if the comparison
            ' chart is shown.
            lfMinX = ucResultsContinuous.Chart.Chart.ChartArea.AxisX.Min
            lfMaxX = ucResultsContinuous.Chart.Chart.ChartArea.AxisX.Max

            ' With no comparison, the comparison chart is hidden and the continuous chart spans
            ' both table rows. Otherwise each chart takes one row.
            If moAnalysis.ComparisonInputs.ComparisonType.GetValue = Common.Analyses.SAM.ComparisonType.eComparisonType.None Then
                chartComparison.Visible = False
                tblCharts.SetRowSpan(ucResultsContinuous, 2)
            Else
                tblCharts.SetRowSpan(ucResultsContinuous, 1)
                chartComparison.Visible = True
                Reports.Analyses.SAM.Charts.DrawComparison(chartComparison.Chart, moAnalysis, Comparisons, False)
                chartComparison.InteractionEnabled = True
                ' Both charts get the union of their X ranges, so they start aligned. For example,
                ' a continuous range of 0–1000 and a comparison range of 50–1200 give 0–1200 for
                ' both zoom histories.
                lfMinX = Math.Min(lfMinX, chartComparison.Chart.ChartArea.AxisX.Min)
                lfMaxX = Math.Max(lfMaxX, chartComparison.Chart.ChartArea.AxisX.Max)
                chartComparison.ResetZoomHistory(lfMinX, lfMaxX)
            End If
            ' The flag suppresses the ViewChanged the reset may raise, so the comparison chart's
            ' just-reset history is not altered again.
            mbZooming = True
            ucResultsContinuous.Chart.ResetZoomHistory(lfMinX, lfMaxX)
            mbZooming = False

            'BEFORE Grinding
            'Populate grid
            gvBefore.BeginUpdate()
            ' BeginUpdate and EndUpdate bracket the column rebuild for the new table.
            ' BestFitColumns runs afterwards, so widths are measured on the final columns and
            ' formats.
            grdBefore.DataSource = Reports.Analyses.SAM.Tables.CreateResultsContinuousTable(moAnalysis, moAnalysis.Results.RQContinuous(ItemNumber, False, ContinuousType), loRQContinuous, vbCrLf)
            gvBefore.PopulateColumns()
            grdBefore.UpdateColumnFormats()
            gvBefore.EndUpdate()
            gvBefore.BestFitColumns()
            'AFTER Grinding
            If moAnalysis.Grinded Then
                ' The tab header appears only when grinding results exist. Otherwise the first tab
                ' is forced, the header is hidden and the after-grinding grid is emptied, so the
                ' after tab cannot be reached.
                tabGrids.ShowTabHeader = DevExpress.Utils.DefaultBoolean.[True]
                gvAfter.BeginUpdate()
                grdAfter.DataSource = Reports.Analyses.SAM.Tables.CreateResultsContinuousTable(moAnalysis, moAnalysis.Results.RQContinuous(ItemNumber, True, ContinuousType), loRQContinuous, vbCrLf)
                gvAfter.PopulateColumns()
                grdAfter.UpdateColumnFormats()
                gvAfter.EndUpdate()
                gvAfter.BestFitColumns()
            Else
                tabGrids.SelectedTabPageIndex = 0
                tabGrids.ShowTabHeader = DevExpress.Utils.DefaultBoolean.[False]
                grdAfter.DataSource = Nothing
            End If

        End If

        ' The map is drawn here only when the control is already visible. Otherwise Show draws it.
        If Visible AndAlso Wpf.WpfHost.IsAvailable Then
            DrawMap()
        End If

        UpdateLanguage()

    End Sub

    Public Overrides Sub UpdateLanguage()
        If Not moAnalysis Is Nothing Then
            tbpBefore.Text = Languages.Strings.NoGrinding
            tbpAfter.Text = Languages.Strings.AfterGrinding
            ucResultsContinuous.UpdateStrings()
            chartComparison.UpdateStrings()
        End If
    End Sub

    ''' <summary>
    ''' Visible is cleared first. Then every handler added in Show is removed, so map and chart
    ''' events cannot change the analysis while the control is hidden. The map legend is cleared and
    ''' the map detached.
    ''' </summary>
    Public Overrides Sub Hide()
        Visible = False
        If ucResultsContinuous.HasMap Then
            RemoveHandler ucResultsContinuous.Map.MapCenterChanged, AddressOf Map_MapCenterChanged
            RemoveHandler ucResultsContinuous.Map.ExportToKML, AddressOf Map_ExportToKML
            RemoveHandler ucResultsContinuous.Map.ExportToKMZ, AddressOf Map_ExportToKMZ
            RemoveHandler ucResultsContinuous.Map.ZoomChanged, AddressOf Map_ZoomChanged
            ucResultsContinuous.Map.Legend = Nothing
            ucResultsContinuous.DetachMap()
        End If
        RemoveHandler ucResultsContinuous.Chart.DrawChartForPrinting, AddressOf chartContinuous_DrawChartForPrinting
        RemoveHandler ucResultsContinuous.Chart.ScrollXChanged, AddressOf chartContinuous_ScrollXChanged
        RemoveHandler ucResultsContinuous.Chart.ViewChanged, AddressOf chartContinuous_ViewChanged
        RemoveHandler ucResultsContinuous.Chart.ZoomedToExtent, AddressOf chartContinuous_ZoomedToExtent
    End Sub

    ''' <summary>
    ''' DrawMap runs before the map handlers are attached. Any center or zoom events raised while it
    ''' sets the view are therefore not written back into the analysis. Handlers are attached only
    ''' if a map exists.
    ''' </summary>
    Public Overrides Sub Show()
        If Wpf.WpfHost.IsAvailable Then DrawMap()
        If ucResultsContinuous.HasMap Then
            AddHandler ucResultsContinuous.Map.MapCenterChanged, AddressOf Map_MapCenterChanged
            AddHandler ucResultsContinuous.Map.ExportToKML, AddressOf Map_ExportToKML
            AddHandler ucResultsContinuous.Map.ExportToKMZ, AddressOf Map_ExportToKMZ
            AddHandler ucResultsContinuous.Map.ZoomChanged, AddressOf Map_ZoomChanged
        End If
        AddHandler ucResultsContinuous.Chart.DrawChartForPrinting, AddressOf chartContinuous_DrawChartForPrinting
        AddHandler ucResultsContinuous.Chart.ScrollXChanged, AddressOf chartContinuous_ScrollXChanged
        AddHandler ucResultsContinuous.Chart.ViewChanged, AddressOf chartContinuous_ViewChanged
        AddHandler ucResultsContinuous.Chart.ZoomedToExtent, AddressOf chartContinuous_ZoomedToExtent
        Visible = True
    End Sub

    Private Sub DrawMap()
        ' Holds the ride-quality index name shown in each segment tooltip. It stays empty for
        ' other continuous types.
        Dim sName As String = ""
        Dim oSection As Common.ExpandedSelection
        Dim oData As Telerik.Windows.Controls.Map.ExtendedData
        Dim oPoly As Telerik.Windows.Controls.Map.PolylineData
        Dim oFill As Telerik.Windows.Controls.Map.MapShapeFill
        Dim oSchema As Telerik.Windows.Controls.Map.ExtendedPropertySet
        Dim loSegment As Common.SegmentStats
        Dim oTemplate As Windows.DataTemplate
        Dim loResultsContinuous As Common.Analyses.RQ.ResultsContinuous
        Dim loRQContinuous As Common.Analyses.SAM.RideQualityInputs = Nothing

        If ContinuousType = Common.eContinuousType.LongContinuous Then
            sName = Common.RQIndexType.ToString(moAnalysis.SelectedLongContinuous.RideQualityIndex)
            loRQContinuous = moAnalysis.SelectedLongContinuous
        ElseIf ContinuousType = Common.eContinuousType.ShortContinuous Then
            sName = Common.RQIndexType.ToString(moAnalysis.SelectedShortContinuous.RideQualityIndex)
            loRQContinuous = moAnalysis.SelectedShortContinuous
        End If

        ' Re-initializes the host with a map only when the selected profiles have routes in the
        ' project files. HasMap then decides whether anything is drawn.
        ucResultsContinuous.Initialize(True, moAnalysis.SelectedProfiles.HasRoutes(Common.Workspace.Project.Files), False)

        If (ucResultsContinuous.HasMap) Then
            oSection = moAnalysis.SelectedProfiles(0).Expand(moAnalysis.FilesReadOnly)
            oTemplate = ucResultsContinuous.Map.FindTemplate("RQContinuousTooltip")
            ucResultsContinuous.Map.ClearOverlays()
            ' Restores the zoom and center saved by Map_ZoomChanged and Map_MapCenterChanged.
            ucResultsContinuous.Map.SetView(moAnalysis.MapZoomLevel.GetValue,
                                            moAnalysis.CenterLatitude.GetValue,
                                            moAnalysis.CenterLongitude.GetValue)
            ucResultsContinuous.Map.NavigationItems.Clear()
            MapUtils.AddNavigationItem(ucResultsContinuous.Map, oSection.File, oSection.Section)


            ' The schema registers the three string keys "start", "stop" and "value", which each
            ' polyline's tooltip data fills in for the RQContinuousTooltip template.
            oSchema = New Telerik.Windows.Controls.Map.ExtendedPropertySet()
            oSchema.RegisterProperty("start", "start", GetType(String), String.Empty)
            oSchema.RegisterProperty("stop", "stop", GetType(String), String.Empty)
            oSchema.RegisterProperty("value", "value", GetType(String), String.Empty)
            ' A single red fill, six units thick, is shared by every before-grinding polyline.
            oFill = New Telerik.Windows.Controls.Map.MapShapeFill()
            oFill.Stroke = Windows.Media.Brushes.Red
            oFill.StrokeThickness = 6
            loResultsContinuous = moAnalysis.Results.RQContinuous(ItemNumber, False, ContinuousType)
            ' The loop bound is the row count of the coordinate table, and each index is used
            ' directly into DeviationSegments. The two are therefore taken to line up one to one.
            For ix As Integer = 0 To Reports.Analyses.SAM.Tables.CreateContinuousTableWithCoordinates(moAnalysis, loResultsContinuous, loRQContinuous, " ").Rows.Count - 1
                loSegment = loResultsContinuous.DeviationSegments(ix)
                oPoly = New Telerik.Windows.Controls.Map.PolylineData()
                ' BeginInit and EndInit bracket the point, fill and tooltip setup, so the shape is
                ' finalized once before it is added to the map.
                oPoly.BeginInit()
                oPoly.Points = New Telerik.Windows.Controls.Map.LocationCollection()
                For Each loPoint As LORDATIX.PointD In loSegment.Route
                    ' A route point's Y is used as latitude and its X as longitude.
                    oPoly.Points.Add(New Telerik.Windows.Controls.Map.Location(loPoint.Y, loPoint.X))
                Next loPoint
                oPoly.ShapeFill = oFill
                oData = New Telerik.Windows.Controls.Map.ExtendedData(oSchema)
                ' The start and stop tooltips give the segment's location indexes as location text
                ' for the section's file.
                oData.SetValue("start", Languages.Strings.LocationStart & " " & Common.Workspace.Project.LocationText & ": " & Reports.Utils.LocationValueToText(oSection.File, loSegment.StartIndex.GetValue))
                oData.SetValue("stop", Languages.Strings.LocationStop & " " & Common.Workspace.Project.LocationText & ": " & Reports.Utils.LocationValueToText(oSection.File, loSegment.StopIndex.GetValue))
                ' The unit, in short form in parentheses, is inserted after the index name only
                ' when the value has units.
                If loSegment.Value.HasUnits Then
                    oData.SetValue("value", sName & " " & loSegment.Value.Unit.ToString(LORDATIX.Units.UnitFormat.ShortNameParantheses) & ": " & loSegment.Value.ToString())
                Else
                    oData.SetValue("value", sName & ": " & loSegment.Value.ToString())
                End If
                oPoly.ExtendedData = oData
                oPoly.ToolTipTemplate = oTemplate
                oPoly.EndInit()
                ucResultsContinuous.Map.AddShape(oPoly)
            Next
            ' After-grinding segments are drawn in blue with the same schema and template. The
            ' red/blue legend is built only here, so it appears only when both sets are drawn.
            If moAnalysis.Grinded Then
                oFill = New Telerik.Windows.Controls.Map.MapShapeFill()
                oFill.Stroke = Windows.Media.Brushes.Blue
                oFill.StrokeThickness = 6
                loResultsContinuous = moAnalysis.Results.RQContinuous(ItemNumber, True, ContinuousType)
                For ix As Integer = 0 To Reports.Analyses.SAM.Tables.CreateContinuousTableWithCoordinates(moAnalysis, loResultsContinuous, loRQContinuous, " ").Rows.Count - 1
                    loSegment = loResultsContinuous.DeviationSegments(ix)
                    oPoly = New Telerik.Windows.Controls.Map.PolylineData()
                    oPoly.BeginInit()
                    oPoly.Points = New Telerik.Windows.Controls.Map.LocationCollection()
                    For Each loPoint As LORDATIX.PointD In loSegment.Route
                        oPoly.Points.Add(New Telerik.Windows.Controls.Map.Location(loPoint.Y, loPoint.X))
                    Next loPoint
                    oPoly.ShapeFill = oFill
                    oData = New Telerik.Windows.Controls.Map.ExtendedData(oSchema)
                    oData.SetValue("start", Languages.Strings.LocationStart & " " & Common.Workspace.Project.LocationText & ": " & Reports.Utils.LocationValueToText(oSection.File, loSegment.StartIndex.GetValue))
                    oData.SetValue("stop", Languages.Strings.LocationStop & " " & Common.Workspace.Project.LocationText & ": " & Reports.Utils.LocationValueToText(oSection.File, loSegment.StopIndex.GetValue))
                    If loSegment.Value.HasUnits Then
                        oData.SetValue("value", sName & " " & loSegment.Value.Unit.ToString(LORDATIX.Units.UnitFormat.ShortNameParantheses) & ": " & loSegment.Value.ToString())
                    Else
                        oData.SetValue("value", sName & ": " & loSegment.Value.ToString())
                    End If
                    oPoly.ExtendedData = oData
                    oPoly.ToolTipTemplate = oTemplate
                    oPoly.EndInit()
                    ucResultsContinuous.Map.AddShape(oPoly)
                Next

                Dim loLegendItems As New List(Of Tuple(Of Color, String))
                loLegendItems.Add(New Tuple(Of Color, String)(Color.Red, Languages.Strings.NoGrinding))
                loLegendItems.Add(New Tuple(Of Color, String)(Color.Blue, Languages.Strings.AfterGrinding))
                ucResultsContinuous.Map.Legend = Utils.CreateLegend(New System.Collections.ObjectModel.ReadOnlyCollection(Of Tuple(Of Color, String))(loLegendItems))
            End If
            ' Start and stop markers for the section are drawn last, after every segment shape.
            MapUtils.DrawStartStop(ucResultsContinuous.Map, oSection.File, oSection.Section)
        End If
    End Sub

    ''' <summary>
    ''' Writes KML as a Document that holds the "defect" style, an optional profile folder with the
    ''' section start/stop and file events, and one defect folder per grinding state.
    ''' </summary>
    Private Sub WriteKML(aoProject As Common.Project, aoStream As System.IO.Stream)
        Dim sRQ As String = ""
        Dim oSection As Common.ExpandedSelection
        Dim oXmlWriter As Xml.XmlWriter

        oSection = moAnalysis.SelectedProfiles(0).Expand(moAnalysis.FilesReadOnly)
        oXmlWriter = Reports.KML.CreateXmlWriter(aoStream)
        oXmlWriter.WriteStartElement("Document")
        oXmlWriter.WriteElementString("name", Common.Workspace.Project.Title)
        oXmlWriter.WriteElementString("open", "1")
        ' Defines a red style named "defect" with width 8 for the defect entries written below.
        Reports.KML.WriteStyle(oXmlWriter, "defect", Drawing.Color.Red, 8)
        ' The profile folder is opened only when a profile exists and is closed under the same
        ' test, which keeps the elements balanced.
        If Not oSection.Profile Is Nothing Then
            oXmlWriter.WriteStartElement("Folder")
            oXmlWriter.WriteElementString("name", oSection.Title)
        End If
        Reports.KML.WriteSectionStartStop(oXmlWriter, oSection.Section)
        Reports.KML.WriteEvents(oXmlWriter, oSection.File)

        ' The defect label is the index name, followed by the threshold unit in short form with a
        ' space and parentheses when the threshold has units.
        If ContinuousType = Common.eContinuousType.LongContinuous Then
            sRQ = Common.RQIndexType.ToString(moAnalysis.SelectedLongContinuous.RideQualityIndex)
            If moAnalysis.SelectedLongContinuous.Threshold.HasUnits Then
                sRQ &= moAnalysis.SelectedLongContinuous.Threshold.Unit.ToString(LORDATIX.Units.UnitFormat.ShortNameSpaceAndParantheses)
            End If
        ElseIf ContinuousType = Common.eContinuousType.ShortContinuous Then
            sRQ = Common.RQIndexType.ToString(moAnalysis.SelectedShortContinuous.RideQualityIndex)
            If moAnalysis.SelectedShortContinuous.Threshold.HasUnits Then
                sRQ &= moAnalysis.SelectedShortContinuous.Threshold.Unit.ToString(LORDATIX.Units.UnitFormat.ShortNameSpaceAndParantheses)
            End If
        End If

        oXmlWriter.WriteStartElement("Folder")
        oXmlWriter.WriteElementString("name", "RQ " & Common.ContinuousType.ToString(ContinuousType) & " Defects (No Grinding)")
        Reports.KML.WriteDefects(oXmlWriter, oSection.File, sRQ, moAnalysis.Results.RQContinuous(ItemNumber, False, ContinuousType).DeviationSegments)
        oXmlWriter.WriteEndElement()
        If (moAnalysis.Grinded) Then
            oXmlWriter.WriteStartElement("Folder")
            oXmlWriter.WriteElementString("name", "RQ " & Common.ContinuousType.ToString(ContinuousType) & " Defects (After Grinding)")
            Reports.KML.WriteDefects(oXmlWriter, oSection.File, sRQ, moAnalysis.Results.RQContinuous(ItemNumber, True, ContinuousType).DeviationSegments)
            oXmlWriter.WriteEndElement()
        End If
        If Not oSection.Profile Is Nothing Then
            oXmlWriter.WriteEndElement()
        End If
        ' The first end closes Document. The second closes the element already open when
        ' Reports.KML.CreateXmlWriter returned, since this method opens nothing else that is still
        ' unclosed.
        oXmlWriter.WriteEndElement()
        oXmlWriter.WriteEndElement()
        oXmlWriter.Close()

    End Sub

End Class
