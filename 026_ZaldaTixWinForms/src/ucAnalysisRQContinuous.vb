' A user control that shows the continuous results of an RQ analysis as a chart, a grid and, when
' the selected profiles have routes, a map; it also exports the chosen profile's deviation
' segments to KML or KMZ. The host must call SetAnalysis before UpdateData, Show or any handler
' that reads mAnalysis, and ClearData drops the analysis again. UpdateData fills the profile
' drop-down and calls LoadResults, which redraws chart and grid and, only while the control is
' visible, the map through InitializeMap and DrawMap. Show and Hide attach and detach the printing
' and map event handlers. Map zoom and centre changes are written back into the analysis so the
' next DrawMap restores the same view.
Imports LORDATIX
Imports LORDATIX.UI.Win
Imports DevExpress.XtraEditors
Imports ZaldaTix.Common.Analyses

Namespace ZaldaTix.WinForms
Friend Class ucAnalysisRQContinuous

    ''' <summary>
    ''' Set by SetAnalysis and cleared by ClearData. Only the map centre and zoom handlers check it
    ''' for Nothing; every other member dereferences it directly.
    ''' </summary>
    Private mAnalysis As ZaldaTix.Common.Analyses.RQ.Analysis
    ''' <summary>
    ''' Ready is set False while UpdateData rebuilds the drop-down, so the edit-value handler does
    ''' not reload results for each item change made in code.
    ''' </summary>
    Private mStatus As New LORDATIX.Status

#Region "New"

    Public Sub New()
        InitializeComponent()
        ' Starts with False as the second argument; InitializeMap switches to True once the
        ' selected profiles have routes.
        ucResults.Initialize(True, False, True)
    End Sub

#End Region

#Region "Form - Control - Intact"

    ''' <summary>
    ''' Printing draws the chart with True, while LoadResults draws it on screen with False. Show
    ''' attaches this handler and Hide removes it.
    ''' </summary>
    Private Sub chartResults_DrawChartForPrinting(ByVal ChartEx As LORDATIX.UI.Win.ChartEx)
        ZaldaTix.Win.Analyses.RQ.Charts.DrawContinuousChart(ChartEx, True)
    End Sub

    Private Sub ddProfile_EditValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles ddProfile.EditValueChanged
        If mStatus.Ready Then
            Dim DX As LORDATIX.UI.Win.DXComboBox3 = DirectCast(sender, LORDATIX.UI.Win.DXComboBox3)
            Utils.AddTrace(Name, DX.Name, DX.SelectedStringItem.Text)
            ' The stored key drives the chart, the grid, the map and WriteKML, so all of them
            ' follow the new profile after LoadResults.
            mAnalysis.SelectedResultKey.SetValue(DX.SelectedStringItem.Value)
            LoadResults()
        End If
    End Sub

    Private Sub Map_MapCenterChanged(ByVal Longitude As Double, ByVal Latitude As Double)
        If mAnalysis IsNot Nothing Then
            mAnalysis.CenterLatitude.SetValue(Latitude)
            mAnalysis.CenterLongitude.SetValue(Longitude)
        End If
    End Sub

    Private Sub Map_ExportToKML(ByVal FileName As String)
        ' The file container is handled by Reports.KML, and the document body is produced by the
        ' WriteKML callback; the KMZ export below shares it.
        Reports.KML.ToKML(ZaldaTix.Common.Application.Project, FileName, AddressOf WriteKML)
    End Sub

    Private Sub Map_ExportToKMZ(ByVal FileName As String)
        Reports.KML.ToKMZ(ZaldaTix.Common.Application.Project, FileName, AddressOf WriteKML)
    End Sub

    Private Sub Map_ZoomChanged(ByVal ZoomLevel As Integer)
        ' The value is stored only when it differs from the one already saved, so repeated zoom
        ' events with the same level change nothing.
        If mAnalysis IsNot Nothing AndAlso ZoomLevel <> mAnalysis.MapZoomLevel.GetValue Then
            mAnalysis.MapZoomLevel.SetValue(ZoomLevel)
        End If
    End Sub

    Private Sub ucResults_FileNameRequested(ByRef FileName As String) Handles ucResults.FileNameRequested
        ' Builds a four-line name separated by CR LF: project title, selected profile title,
        ' analysis name and the Continuous interval type. The selected key must exist in
        ' SelectedProfiles.
        FileName = ZaldaTix.Common.Application.Project.Title & ControlChars.CrLf & _
                   mAnalysis.SelectedProfiles(mAnalysis.SelectedResultKey.GetValue).Expand(mAnalysis.FilesReadOnly).Title & ControlChars.CrLf & _
                   My.Resources.Strings.AnalysisRideQuality & ControlChars.CrLf & _
                   RQ.RQIntervalType.ToString(RQ.RQIntervalType.eRQIntervalType.Continuous)
    End Sub

#End Region

    ''' <summary>
    ''' Reverses Show. Map handlers are removed only when a map exists, and the map is then detached
    ''' from ucResults.
    ''' </summary>
    Friend Sub Hide()
        Me.Visible = False
        RemoveHandler ucResults.Chart.DrawChartForPrinting, AddressOf chartResults_DrawChartForPrinting
        If ucResults.Map IsNot Nothing Then
            RemoveHandler ucResults.Map.MapCenterChanged, AddressOf Map_MapCenterChanged
            RemoveHandler ucResults.Map.ExportToKML, AddressOf Map_ExportToKML
            RemoveHandler ucResults.Map.ExportToKMZ, AddressOf Map_ExportToKMZ
            RemoveHandler ucResults.Map.ZoomChanged, AddressOf Map_ZoomChanged
            ucResults.Map.AddPrinterImage(Nothing)
            ucResults.DetachMap()
        End If
    End Sub

    ''' <summary>
    ''' Show and Hide must alternate, because AddHandler does not check for an existing
    ''' subscription, and a second Show would attach the printing handler twice.
    ''' </summary>
    Friend Sub Show()
        InitializeMap()
        DrawMap()
        AddHandler ucResults.Chart.DrawChartForPrinting, AddressOf chartResults_DrawChartForPrinting
        Me.Visible = True
    End Sub

    Friend Sub SetAnalysis(ByVal Analysis As ZaldaTix.Common.Analyses.RQ.Analysis)
        mAnalysis = Analysis
    End Sub

    Friend Sub ClearData()
        mAnalysis = Nothing
        ucResults.Clear()
    End Sub

    Friend Sub UpdateData()
        ' The current key is kept as NewKey unless it is empty and a fallback is chosen below.
        Dim OldKey As String = mAnalysis.SelectedResultKey.GetValue
        Dim NewKey As String = OldKey

        mStatus.Ready = False
        ddProfile.Properties.BeginUpdate()
        ddProfile.Properties.Items.Clear()
        For Each selectedProfile As ZaldaTix.Common.SelectedProfile In mAnalysis.SelectedProfiles
            Dim Data As ZaldaTix.Common.ExpandedSelection = selectedProfile.Expand(mAnalysis.FilesReadOnly)
            ' Indices that need left and right data list profiles by file name; the others list
            ' them by selection title.
            If mAnalysis.CurrentRQIndex.RequiresLeftRight Then
                ddProfile.AddItem(Data.File.Name, selectedProfile.Key)
            Else
                ddProfile.AddItem(Data.Title, selectedProfile.Key)
            End If
        Next
        ' Example: with an empty key and one continuous result, the first profile's key becomes
        ' the selection. With no results, the key stays empty.
        If NewKey.Length = 0 AndAlso mAnalysis.CurrentRQIndex.ResultsContinuous.Count <> 0 Then
            NewKey = mAnalysis.SelectedProfiles.Item(0).Key
            mAnalysis.SelectedResultKey.SetValue(NewKey)
        End If
        ddProfile.Properties.EndUpdate()
        ' The current item is set after EndUpdate, so the item is already in the list. Because
        ' Ready is still False, the change handler ignores it.
        ddProfile.SetCurrentItem(NewKey)
        ddProfile.AccessibilityObject.Name = My.Resources.Strings.Result

        ' Results load once for the final key; only then is Ready restored for user changes.
        LoadResults()
        ucResults.UpdateStrings()
        mStatus.Ready = True
    End Sub

    Private Sub LoadResults()
        ' When the analysis has not been analyzed, chart, grid and map are all cleared instead.
        If mAnalysis.Analyzed Then
            ' Chart
            ZaldaTix.Win.Analyses.RQ.Charts.DrawContinuousChart(ucResults.Chart.ResultsChart, False)
            ucResults.Chart.UpdateDefaultAxisRanges(True)
            ' Grid
            ucResults.Grid.BeginUpdate()
            ucResults.GridControl.DataSource = RQ.Tables.CreateResultsContinuousTable(mAnalysis, mAnalysis.SelectedResultKey.GetValue, LORDATIX.ControlChars.CrLf)
            ucResults.Grid.PopulateColumns()
            ucResults.GridControl.UpdateColumnFormats()
            ucResults.Grid.EndUpdate()
            ' Column widths are fitted after EndUpdate, so they are measured on the final columns
            ' and data.
            ucResults.Grid.BestFitColumns()
            ' Map
            If Me.Visible Then
                ' While the control is hidden, the map is skipped here; Show draws it when the
                ' control is displayed again.
                InitializeMap()
                DrawMap()
            End If
        Else
            ucResults.Clear()
        End If
    End Sub

    Private Sub InitializeMap()
        ' The map is enabled only if the selected profiles have routes in the project's files;
        ' otherwise ucResults is initialized without it.
        If mAnalysis.SelectedProfiles.HasRoutes(ZaldaTix.Common.Application.Project.Files) Then
            ' Handlers are added only when the map is first initialized, which avoids duplicate
            ' subscriptions on later redraws.
            If Not ucResults.MapInitialized Then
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

    Private Sub DrawMap()
        ' Reapplies the route check so that a map which is no longer needed is turned off before
        ' drawing.
        ucResults.Initialize(True, mAnalysis.SelectedProfiles.HasRoutes(ZaldaTix.Common.Application.Project.Files), True)
        If ucResults.MapInitialized Then
            Dim selKey As String
            Dim selPolyline As Telerik.Windows.Controls.Map.PolylineData
            Dim selColor As Telerik.Windows.Controls.Map.MapShapeFill
            Dim selSource As Telerik.Windows.Controls.Map.ExtendedPropertySet
            Dim selExtendedData As Telerik.Windows.Controls.Map.ExtendedData
            Dim selTemplate As System.Windows.DataTemplate
            Dim selExpandedSelection As ZaldaTix.Common.ExpandedSelection

            ' Existing overlays and grid lines are removed so repeated redraws do not stack
            ' shapes.
            ucResults.Map.ClearOverlays()
            ucResults.Map.GridLines.Clear()
            MapUtils.AddNavigationItems(ucResults.Map, mAnalysis.SelectedProfiles)

            ' Draw defects
            selKey = mAnalysis.SelectedResultKey.GetValue
            If mAnalysis.Analyzed Then
                ' The selected key must exist both in SelectedProfiles and in ResultsContinuous of
                ' the current index.
                selExpandedSelection = mAnalysis.SelectedProfiles.Item(selKey).Expand(mAnalysis.FilesReadOnly)
                selTemplate = ucResults.Map.FindTemplate("ShapeToolTips")
                ' Set view & draw start/stop
                ucResults.Map.SetView(mAnalysis.MapZoomLevel.GetValue, mAnalysis.CenterLatitude.GetValue, mAnalysis.CenterLongitude.GetValue)
                MapUtils.DrawStartStop(ucResults.Map, selExpandedSelection.File, selExpandedSelection.Section)
                ' One red fill with a stroke width of 4 and one property set are shared by every
                ' deviation polyline.
                selColor = New Telerik.Windows.Controls.Map.MapShapeFill
                selColor.Stroke = System.Windows.Media.Brushes.Red
                selColor.StrokeThickness = 4
                selSource = New Telerik.Windows.Controls.Map.ExtendedPropertySet
                selSource.RegisterProperty("ToolTips", "ToolTips", GetType(String), String.Empty)
                selSource.RegisterProperty("StartLocation", "StartLocation", GetType(String), String.Empty)
                selSource.RegisterProperty("RQIndex", "RQIndex", GetType(String), String.Empty)
                For Each segmentStats As ZaldaTix.Common.SegmentStats In mAnalysis.CurrentRQIndex.ResultsContinuous.Item(selKey).DeviationSegments
                    selPolyline = MapUtils.CreatePolyline(segmentStats.Route)
                    selExtendedData = New Telerik.Windows.Controls.Map.ExtendedData(selSource)
                    selExtendedData.SetValue("ToolTips", My.Resources.Strings.LocationStart & ": " & ZaldaTix.Common.Application.Project.LocationText & " = " & ZaldaTix.Common.Globals.LocationValueToText(selExpandedSelection.File, segmentStats.StartIndex.GetValue))
                    selExtendedData.SetValue("StartLocation", My.Resources.Strings.LocationStop & ": " & ZaldaTix.Common.Application.Project.LocationText & " = " & ZaldaTix.Common.Globals.LocationValueToText(selExpandedSelection.File, segmentStats.StopIndex.GetValue))
                    ' Tooltip text takes the form index, unit, equals, value when the value has
                    ' units, and index equals value otherwise.
                    If segmentStats.Value.HasUnits Then
                        selExtendedData.SetValue("RQIndex", mAnalysis.RQIndex.ToString & ": " & segmentStats.Value.Unit.ToString(eUnitFormat.ShortNameParantheses) & " = " & segmentStats.Value.ToString)
                    Else
                        selExtendedData.SetValue("RQIndex", mAnalysis.RQIndex.ToString & " = " & segmentStats.Value.ToString)
                    End If
                    selPolyline.ExtendedData = selExtendedData
                    selPolyline.ShapeFill = selColor
                    selPolyline.ToolTipTemplate = selTemplate
                    ucResults.Map.AddShape(selPolyline)
                Next
            End If
        End If
    End Sub

    ''' <summary>
    ''' Writes a Document that holds, when the selection has a profile, a folder named after it.
    ''' Inside go the section start and stop, the events and a deviations folder. The end elements
    ''' below close these in reverse order.
    ''' </summary>
    Private Sub WriteKML(ByVal Project As ZaldaTix.Common.Project, ByVal OutputStream As System.IO.Stream)
        Dim selExpandedSelection As ZaldaTix.Common.ExpandedSelection = mAnalysis.SelectedProfiles.Item(mAnalysis.SelectedResultKey.GetValue).Expand(mAnalysis.FilesReadOnly)
        Dim XmlWriter As Xml.XmlWriter = Reports.KML.CreateXmlWriter(OutputStream)
        XmlWriter.WriteStartElement("Document")
        XmlWriter.WriteElementString("name", ZaldaTix.Common.Application.Project.Title)
        ' Bin style
        XmlWriter.WriteElementString("open", "0")
        Reports.KML.WriteStyle(XmlWriter, "Defects", System.Drawing.Color.Red, 8)
        If selExpandedSelection.Profile IsNot Nothing Then
            XmlWriter.WriteStartElement("Folder")
            XmlWriter.WriteElementString("name", selExpandedSelection.Title)
        End If
        ' Write Start/Stop
        Reports.KML.WriteSectionStartStop(XmlWriter, selExpandedSelection.Section)
        ' Write Events
        Reports.KML.WriteEvents(XmlWriter, selExpandedSelection.File)
        ' Write Defects
        Dim IndexText As String = mAnalysis.RQIndex.ToString
        ' The unit of the continuous threshold, when present, is appended to the index name and
        ' labels the deviation values.
        If mAnalysis.CurrentRQIndex.ContinuousThreshold.HasUnits Then IndexText &= mAnalysis.CurrentRQIndex.ContinuousThreshold.Unit.ToString(eUnitFormat.ShortNameSpaceAndParantheses)
        XmlWriter.WriteStartElement("Folder")
        XmlWriter.WriteElementString("name", My.Resources.Strings.DataDeviations)
        XmlWriter.WriteElementString("open", "0")
        Reports.KML.WriteDefects(XmlWriter, selExpandedSelection.File, IndexText, mAnalysis.CurrentRQIndex.ResultsContinuous.Item(mAnalysis.SelectedResultKey.GetValue).DeviationSegments)

        XmlWriter.WriteEndElement()

        If selExpandedSelection.Profile IsNot Nothing Then
            XmlWriter.WriteEndElement()
        End If
        ' Placemarks
        XmlWriter.WriteEndElement()
        XmlWriter.WriteEndElement()
        ' Closing the writer flushes the written XML to OutputStream.
        XmlWriter.Close()
    End Sub

End Class
End Namespace
