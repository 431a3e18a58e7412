' Shows the continuous ride quality results for one chosen profile as a chart and a table, plus a
' map when the WPF host is available and the selected profiles have routes. The owner sets
' Analysis and then calls UpdateData, which fills the profile drop-down and loads the results.
' Show and Hide attach and detach the chart-printing and map event handlers. Picking a profile
' stores its key in the analysis and reloads. Map zoom and centre changes are written back into
' the analysis, and DrawMap restores the view from those values. KML and KMZ export both use
' WriteKML.
Imports ZaldaTix.Common.Analyses.RQ
Imports ZaldaTix.Common.Analyses.RQ.Extensions
Imports ZaldaTix.Reports.Analyses.RQ
Imports ZaldaTix.Reports.Analyses.RQ.Charts
Imports lordatixChart = LORDATIX.UI.Win
Imports lordatixUnits = LORDATIX.Units
Imports ZaldaTix.Reports
Imports ZaldaTix.Languages
Imports ZaldaTix.Reports.Analyses.RQ.Tables
Imports ZaldaTix.WinForms.MapUtils

Friend NotInheritable Class ucAnalysisRQContinuous
    Inherits DevExpress.XtraEditors.XtraUserControl

    Private moAnalysis As ZaldaTix.Common.Analyses.RQ.Analysis
    ''' <summary>
    ''' Set to False while UpdateData rebuilds the drop-down, so ddProfile_EditValueChanged ignores
    ''' the changes the rebuild itself raises.
    ''' </summary>
    Private ReadOnly moStatus As New lordatix.Status

    Public Sub New()
        MyBase.New()
        'Default Constructor
        InitializeComponent()
        ' Starts with the second flag False. InitializeMap passes True there only when routes
        ' exist, so the map is added later if it is needed.
        ucResults.Initialize(True, False, True)
    End Sub
    ''' <summary>
    ''' Detaches every handler that Show or InitializeMap attached, so a hidden control no longer
    ''' answers chart-printing or map events.
    ''' </summary>
    Friend Sub Hide()
        Visible = False
        RemoveHandler ucResults.Chart.DrawChartForPrinting, AddressOf chartResults_DrawChartForPrinting

        If ucResults.Map IsNot Nothing Then
            RemoveHandler ucResults.Map.MapCenterChanged, AddressOf Map_MapCenterChanged
            RemoveHandler ucResults.Map.ExportToKML, AddressOf Map_ExportToKML
            RemoveHandler ucResults.Map.ExportToKMZ, AddressOf Map_ExportToKMZ
            RemoveHandler ucResults.Map.ZoomChanged, AddressOf Map_ZoomChanged
            'Remove reference to legend. It will get reparented by the Report Viewer
            ucResults.Map.Legend = Nothing
            ucResults.DetachMap()
        End If

    End Sub
    ''' <summary>
    ''' InitializeMap must run first, because it creates the map and hooks its events that DrawMap
    ''' then uses.
    ''' </summary>
    Friend Sub Show()
        InitializeMap()
        If Wpf.WpfHost.IsAvailable Then DrawMap()
        AddHandler ucResults.Chart.DrawChartForPrinting, AddressOf chartResults_DrawChartForPrinting
        Visible = True
    End Sub
    Private Sub chartResults_DrawChartForPrinting(ByVal aoChart As lordatixChart.ChartEx)
        DrawContinuousChart(aoChart, True)
    End Sub
    ''' <summary>
    ''' Runs only when Ready is True, so selections made by UpdateData do not reload the results a
    ''' second time.
    ''' </summary>
    Private Sub ddProfile_EditValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles ddProfile.EditValueChanged
        If moStatus.Ready Then
            Dim loComboBox As DXComboBox3 = CType(sender, DXComboBox3)
            moAnalysis.SelectedResultKey.SetValue(loComboBox.SelectedStringItem.Value)
            LoadResults()
        End If
    End Sub
    Private Sub Map_MapCenterChanged(ByVal afLongitude As Double, ByVal afLatitude As Double)
        If moAnalysis IsNot Nothing Then
            moAnalysis.CenterLatitude.SetValue(afLatitude)
            moAnalysis.CenterLongitude.SetValue(afLongitude)
        End If
    End Sub
    Private Sub Map_ExportToKML(ByVal asFile As String)
        ZaldaTix.Reports.KML.ToKML(ZaldaTix.Common.Workspace.Project, asFile, AddressOf WriteKML)
    End Sub
    Private Sub Map_ExportToKMZ(ByVal asFile As String)
        ZaldaTix.Reports.KML.ToKMZ(ZaldaTix.Common.Workspace.Project, asFile, AddressOf WriteKML)
    End Sub
    ''' <summary>
    ''' Writes only a changed level, which avoids a needless SetValue when the map reports the level
    ''' it already has.
    ''' </summary>
    Private Sub Map_ZoomChanged(ByVal aiLevel As Integer)
        If moAnalysis IsNot Nothing _
        AndAlso aiLevel <> moAnalysis.MapZoomLevel.GetValue Then
            moAnalysis.MapZoomLevel.SetValue(aiLevel)
        End If
    End Sub
    ''' <summary>
    ''' Builds a name such as "&lt;project title&gt; - &lt;profile title&gt; -
    ''' &lt;AnalysisRideQuality text&gt; - &lt;Continuous interval name&gt;" from the currently
    ''' selected result key.
    ''' </summary>
    Private Sub ucResults_FileNameRequested(ByRef asFileName As String) Handles ucResults.FileNameRequested
        asFileName = ZaldaTix.Common.Workspace.Project.Title &
                    " - " & moAnalysis.SelectedProfiles(moAnalysis.SelectedResultKey.GetValue()).Expand(moAnalysis.FilesReadOnly).Title &
        " - " & Strings.AnalysisRideQuality & " - " & RQIntervalType.ToString(RQIntervalType.eRQIntervalType.Continuous)
    End Sub

#Region " State "
    ''' <summary>
    ''' Write-only. Setting it does not refresh anything, so the caller must follow it with
    ''' UpdateData.
    ''' </summary>
    Friend WriteOnly Property Analysis As ZaldaTix.Common.Analyses.RQ.Analysis
        Set(value As ZaldaTix.Common.Analyses.RQ.Analysis)
            moAnalysis = value
        End Set
    End Property

    Friend Sub ClearData()
        moAnalysis = Nothing
        ucResults.Clear()
    End Sub

    'assumes that moAnalysis is up to date
    Friend Sub UpdateData()
        ' Read before the items are cleared, so the earlier selection can be restored once the
        ' list is rebuilt.
        Dim loResultKey = moAnalysis.SelectedResultKey.GetValue
        moStatus.Ready = False
        With ddProfile.Properties
            .BeginUpdate()
            .Items.Clear()
            For Each loSelectedProfile In moAnalysis.SelectedProfiles
                Dim loProfile As ZaldaTix.Common.ExpandedSelection = loSelectedProfile.Expand(moAnalysis.FilesReadOnly)
                ' Items are labelled by file name when the index needs left and right data, and by
                ' selection title otherwise. Either way the item value is the selected profile
                ' key.
                If moAnalysis.CurrentRQIndex.RequiresLeftRight Then
                    ddProfile.AddItem(loProfile.File.Name, loSelectedProfile.Key)
                Else
                    ddProfile.AddItem(loProfile.Title, loSelectedProfile.Key)
                End If
            Next
        End With
        'Select first item
        If loResultKey.Length = 0 AndAlso moAnalysis.CurrentRQIndex.ResultsContinuous.Count <> 0 Then
            ' The key is stored in the analysis so that LoadResults, DrawMap, WriteKML and the
            ' file name all use the same profile. With no continuous results the key stays empty.
            loResultKey = moAnalysis.SelectedProfiles(0).Key
            moAnalysis.SelectedResultKey.SetValue(loResultKey)
        End If
        ddProfile.Properties.EndUpdate()
        ' Called after EndUpdate while Ready is still False, so the handler does not fire
        ' LoadResults here.
        ddProfile.SetCurrentItem(loResultKey)

        ddProfile.AccessibilityObject.Name = Strings.Result

        LoadResults()
        ucResults.UpdateStrings()
        ' Set only after the single LoadResults call above, so user changes from now on reload the
        ' results.
        moStatus.Ready = True
    End Sub
    Private Sub LoadResults()
        ' An analysis that has not been analysed empties the chart and table rather than drawing
        ' stale data.
        If moAnalysis.Analyzed Then
            DrawContinuousChart(ucResults.Chart.Chart, False)
            ucResults.Chart.UpdateDefaultAxisRanges(True)
            With ucResults.TableView
                .BeginUpdate
                ' The table is rebuilt for the selected key. Columns are repopulated and formatted
                ' inside BeginUpdate/EndUpdate, and are fitted to their content afterwards.
                ucResults.Table.DataSource = CreateResultsContinuousTable(moAnalysis, moAnalysis.SelectedResultKey.GetValue(), vbCrLf)
                .PopulateColumns()
                ucResults.Table.UpdateColumnFormats()
                .EndUpdate()
                ucResults.TableView.BestFitColumns()
            End With
            ' A hidden control skips the map, because Show initialises and draws it when the
            ' control becomes visible.
            If Visible Then
                InitializeMap()
                If Wpf.WpfHost.IsAvailable Then DrawMap()
            End If
        Else
            ucResults.Clear()
        End If
    End Sub
    Private Sub InitializeMap()
        ' A map is used only when the WPF host exists and some selected profile has a route.
        ' Otherwise the results view is re-initialised without one.
        If Wpf.WpfHost.IsAvailable AndAlso moAnalysis.SelectedProfiles.HasRoutes(ZaldaTix.Common.Workspace.Project.Files) Then
            If Not ucResults.HasMap Then
                ' Handlers are attached only when the map is first created, so calling this again
                ' does not hook the same events twice.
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
        ' Re-initialises to match route presence. Overlays and navigation items are then cleared
        ' so that redraws do not pile up shapes.
        ucResults.Initialize(True, moAnalysis.SelectedProfiles.HasRoutes(ZaldaTix.Common.Workspace.Project.Files), True)
        If ucResults.HasMap Then
            ucResults.Map.ClearOverlays()
            ucResults.Map.NavigationItems.Clear()
            AddNavigationItems(ucResults.Map, moAnalysis.SelectedProfiles)

            Dim lsResultKey As String = moAnalysis.SelectedResultKey.GetValue
            If moAnalysis.Analyzed Then
                Dim loProfile As ZaldaTix.Common.ExpandedSelection = moAnalysis.SelectedProfiles(lsResultKey).Expand(moAnalysis.FilesReadOnly)
                Dim loTemplate = ucResults.Map.FindTemplate("RQContinuousTooltip")
                ' Restores the zoom and centre that Map_ZoomChanged and Map_MapCenterChanged saved
                ' in the analysis.
                ucResults.Map.SetView(moAnalysis.MapZoomLevel.GetValue, moAnalysis.CenterLatitude.GetValue, moAnalysis.CenterLongitude.GetValue)
                'Draw start and stop
                DrawStartStop(ucResults.Map, loProfile.File, loProfile.Section)

                ' One red stroke, 4 units thick, is shared by every deviation segment drawn below.
                Dim loStyle As New Telerik.Windows.Controls.Map.MapShapeFill
                With loStyle
                    .Stroke = System.Windows.Media.Brushes.Red
                    .StrokeThickness = 4
                End With
                ' Declares the three string fields that each segment's tooltip fills in. The
                ' "RQContinuousTooltip" template displays them.
                Dim loProperties As New Telerik.Windows.Controls.Map.ExtendedPropertySet
                With loProperties
                    .RegisterProperty("start", "start", GetType(String), String.Empty)
                    .RegisterProperty("stop", "stop", GetType(String), String.Empty)
                    .RegisterProperty("value", "value", GetType(String), String.Empty)
                End With
                ' Each deviation segment of the selected result becomes one polyline along its
                ' route, labelled with its start and stop locations and its value.
                For Each loSegment In moAnalysis.CurrentRQIndex.ResultsContinuous(lsResultKey).DeviationSegments
                    Dim loData As Telerik.Windows.Controls.Map.PolylineData
                    loData = CreatePolyline(loSegment.Route)
                    Dim loExtendedData As New Telerik.Windows.Controls.Map.ExtendedData(loProperties)
                    loExtendedData.SetValue("start", Strings.LocationStart & " " & ZaldaTix.Common.Workspace.Project.LocationText & ": " & Reports.Utils.LocationValueToText(loProfile.File, loSegment.StartIndex.GetValue))
                    loExtendedData.SetValue("stop", Strings.LocationStop & " " & ZaldaTix.Common.Workspace.Project.LocationText & ": " & Reports.Utils.LocationValueToText(loProfile.File, loSegment.StopIndex.GetValue))
                    ' With units the text reads "<index> <unit in parentheses>: <value>". Without
                    ' units it reads "<index> : <value>".
                    If loSegment.Value.HasUnits Then
                        loExtendedData.SetValue("value", moAnalysis.RQIndex.ToString & " " & loSegment.Value.Unit.ToString(lordatixUnits.UnitFormat.ShortNameParantheses) & ": " & loSegment.Value.ToString())
                    Else
                        loExtendedData.SetValue("value", moAnalysis.RQIndex.ToString & " : " & loSegment.Value.ToString())
                    End If
                    loData.ExtendedData = loExtendedData
                    loData.ShapeFill = loStyle
                    loData.ToolTipTemplate = loTemplate
                    ucResults.Map.AddShape(loData)
                Next
            End If
        End If
    End Sub
    ''' <summary>
    ''' Writes nothing unless both the selected profile and its continuous results are found under
    ''' the current key. The output nests Document, then an optional profile Folder, then the
    ''' section start and stop, the events and a defects Folder.
    ''' </summary>
    Private Sub WriteKML(ByVal aoProject As ZaldaTix.Common.Project, aoStream As System.IO.Stream)
        Dim loResultsContinuous As ResultsContinuous = Nothing
        Dim loSelectedProfile As ZaldaTix.Common.SelectedProfile = Nothing
        Dim lsResultKey As String = moAnalysis.SelectedResultKey.GetValue
        'Find the key
        moAnalysis.SelectedProfiles.TryGetValue(lsResultKey, loSelectedProfile)
        moAnalysis.CurrentRQIndex.ResultsContinuous.TryGetValue(lsResultKey, loResultsContinuous)
        If loSelectedProfile IsNot Nothing AndAlso loResultsContinuous IsNot Nothing Then
            Dim loProfileFile As ZaldaTix.Common.ExpandedSelection = loSelectedProfile.Expand(moAnalysis.FilesReadOnly)
            Dim loWriter As System.Xml.XmlWriter = ZaldaTix.Reports.KML.CreateXmlWriter(aoStream)

            loWriter.WriteStartElement("Document")
            loWriter.WriteElementString("name", ZaldaTix.Common.Workspace.Project.Title)
            loWriter.WriteElementString("open", "1")
            ' Registers the "defect" style, red with width 8, for the defect placemarks written
            ' further down.
            ZaldaTix.Reports.KML.WriteStyle(loWriter, "defect", Drawing.Color.Red, 8)
            ' The profile folder is opened only when a profile exists. It is closed below under
            ' the same test, so the nesting stays balanced.
            If loProfileFile.Profile IsNot Nothing Then
                loWriter.WriteStartElement("Folder")
                loWriter.WriteElementString("name", loProfileFile.Title)
            End If

            ZaldaTix.Reports.KML.WriteSectionStartStop(loWriter, loProfileFile.Section)
            ZaldaTix.Reports.KML.WriteEvents(loWriter, loProfileFile.File)
            ' The label is the index name with the threshold unit appended when the threshold has
            ' units, and is passed to WriteDefects.
            Dim lsUnit As String = moAnalysis.RQIndex.ToString
            If moAnalysis.CurrentRQIndex.ContinuousThreshold.HasUnits Then
                lsUnit &= moAnalysis.CurrentRQIndex.ContinuousThreshold.Unit.ToString(lordatixUnits.UnitFormat.ShortNameSpaceAndParantheses)
            End If
            loWriter.WriteStartElement("Folder")
            loWriter.WriteElementString("name", "RQ Continuous Defects")
            loWriter.WriteElementString("open", "1")
            ZaldaTix.Reports.KML.WriteDefects(loWriter, loProfileFile.File, lsUnit, loResultsContinuous.DeviationSegments)
            loWriter.WriteEndElement() 'Folder
            If loProfileFile.Profile IsNot Nothing Then loWriter.WriteEndElement() 'Folder
            loWriter.WriteEndElement() 'Document
            loWriter.WriteEndElement()
            loWriter.Close()
        End If

    End Sub
#End Region
End Class
