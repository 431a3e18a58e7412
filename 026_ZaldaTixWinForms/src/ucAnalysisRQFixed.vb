' Shows the fixed-interval results of one ride quality analysis as a chart, a grid and, when the
' selected profiles have routes, a map of coloured route segments, with export of the same
' segments to KML or KMZ. SetAnalysis must come before UpdateData, which fills the profile
' dropdown, picks a result key and calls LoadResults to redraw the chart, the table and the map.
' Show and Hide attach and detach the print and map event handlers. The stored
' SelectedFixedResultKey ties the parts together: the chart, table, map, printing, file naming and
' export all read it.
Imports System.Collections.Generic
Imports System.ComponentModel
Imports System.Drawing
Imports System.Data
Imports System.Text
Imports DevExpress.XtraGrid.Views.Base
Imports DevExpress.XtraGrid.Columns
Imports System.Linq
Imports System.IO
Imports System.Xml
Imports Telerik.Windows.Controls.Map
Imports ZaldaTix.Common

Namespace ZaldaTix.WinForms
''' <summary>
''' Hosts a shared results control (ucResults) and adds the analysis-specific drawing, map handling
''' and KML writing to it.
''' </summary>
Friend NotInheritable Class ucAnalysisRQFixed
    Inherits DevExpress.XtraEditors.XtraUserControl

    ''' <summary>
    ''' Analysis being displayed; ClearData sets it to Nothing, and most methods read it without a
    ''' null check, so SetAnalysis must run before UpdateData, Show or a dropdown change.
    ''' </summary>
    Private m_Analysis As Common.Analyses.RQ.Analysis = Nothing
    ''' <summary>
    ''' Ready is False while UpdateData rebuilds the dropdown, so the SelectedIndexChanged events
    ''' raised then do not reload results.
    ''' </summary>
    Private m_Status As LORDATIX.Status = New LORDATIX.Status

#Region " Constructor "
    ''' <summary>
    ''' Creates a new ucAnalysisRQFixed object
    ''' </summary>
    ''' <remarks></remarks>
    Friend Sub New()

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        ucResults.Initialize(True, False, True)

        ' Turns off the legend, title, traveler and cross-section checkboxes on the chart.
        ucResults.ChartControl.AllowLegendCheckBox = False
        ucResults.ChartControl.AllowTitleCheckBox = False
        ucResults.ChartControl.AllowTravelerCheckBox = False
        ucResults.ChartControl.AllowCrossSectionCheckBox = False
    End Sub
#End Region

#Region " Setters "
    ''' <summary>
    ''' Sets the current analysis
    ''' </summary>
    ''' <param name="value">Analysis</param>
    ''' <remarks></remarks>
    Friend Sub SetAnalysis(ByVal value As Common.Analyses.RQ.Analysis)
        Me.m_Analysis = value
    End Sub
#End Region

#Region " Visibility "
    ''' <summary>
    ''' Hides the control and detaches the map
    ''' </summary>
    ''' <remarks></remarks>
    Friend Sub Hide()
        ' Hides first, then unhooks the handlers Show and InitializeMap hooked, so a hidden
        ' control no longer prints its chart or writes map zoom and centre back into the analysis.
        Me.Visible = False

        RemoveHandler ucResults.ChartControl.DrawChartForPrinting, AddressOf Me.Chart_DrawChartForPrinting
        ' Map handlers are only removed when the map exists, matching InitializeMap, which only
        ' adds them when it creates the map.
        If Me.ucResults.MapInitialized Then
            RemoveHandler ucResults.MapControl.ZoomChanged, AddressOf Me.Map_ZoomChanged
            RemoveHandler ucResults.MapControl.MapCenterChanged, AddressOf Me.Map_MapCenterChanged
            RemoveHandler ucResults.MapControl.ExportToKML, AddressOf Me.Map_ExportToKML
            RemoveHandler ucResults.MapControl.ExportToKMZ, AddressOf Me.Map_ExportToKMZ
            ' Clears the legend DrawMap set before the map is detached from this control.
            ucResults.MapControl.Legend = Nothing
            ucResults.DetachMap()
        End If
    End Sub
    ''' <summary>
    ''' Shows data on the control
    ''' </summary>
    ''' <remarks></remarks>
    Friend Sub Show()
        ' Initializes the map before drawing, because DrawMap exits at once when the map has not
        ' been initialized.
        InitializeMap()
        DrawMap()

        ' Hooked only while shown; Hide removes the same handler.
        AddHandler ucResults.ChartControl.DrawChartForPrinting, AddressOf Me.Chart_DrawChartForPrinting
        Me.Visible = True
    End Sub
#End Region

#Region " Update "
    ''' <summary>
    ''' Clears data from the control
    ''' </summary>
    ''' <remarks></remarks>
    Friend Sub ClearData()
        ' Drops the analysis reference as well as the display, so a later UpdateData needs a new
        ' SetAnalysis first.
        m_Analysis = Nothing
        ucResults.Clear()
    End Sub
    ''' <summary>
    ''' Updates the control with the latest data
    ''' </summary>
    ''' <remarks></remarks>
    Friend Sub UpdateData()
        ' Current result key is a profile file key; an empty string means no result has been
        ' chosen yet.
        Dim CurrentIndex As String = m_Analysis.SelectedFixedResultKey.GetValue()
        m_Status.Ready = False

        ' BeginUpdate/EndUpdate batch the item rebuild; each item shows the file name and carries
        ' the file key as its value.
        Me.ddProfile.Properties.BeginUpdate()
        Me.ddProfile.Properties.Items.Clear()
        For Each FKey As String In m_Analysis.SelectedProfiles.FileKeys
            Me.ddProfile.AddItem(Common.Application.Project.Files(FKey).Name, FKey)
        Next
        ' With no stored key and at least one fixed result, the first selected profile becomes the
        ' current result and is saved back into the analysis so every other part reads the same
        ' key.
        If CurrentIndex.Length = 0 Then
            If m_Analysis.CurrentRQIndex.ResultsFixed1.Count <> 0 Then
                CurrentIndex = m_Analysis.SelectedProfiles(0).FileKey.GetValue()
                m_Analysis.SelectedFixedResultKey.SetValue(CurrentIndex)
            End If
        End If
        Me.ddProfile.Properties.EndUpdate()
        ' Selection is made while Ready is still False, so ddProfile_SelectedIndexChanged returns
        ' early and LoadResults runs once below instead of twice.
        Me.ddProfile.SetCurrentItem(CurrentIndex)
        Me.ddProfile.AccessibilityObject.Name = My.Resources.Strings.Result

        LoadResults()
        ucResults.UpdateStrings()
        m_Status.Ready = True
    End Sub
    ''' <summary>
    ''' Loads data and updates the user interface.
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub LoadResults()
        ' Unanalyzed data only clears the display; nothing is drawn from stale results.
        If m_Analysis.Analyzed Then
            'load our chart
            If m_Analysis.RQIndex.GetValue() = Common.Analyses.RQ.RQIndexType.eRQType.RN Then
                Win.Analyses.RQ.Charts.DrawFixedRN(ucResults.ChartControl.Chart, m_Analysis.SelectedFixedResultKey.GetValue(), False)
            Else
                Win.Analyses.RQ.Charts.DrawFixed(ucResults.ChartControl.Chart, m_Analysis.SelectedFixedResultKey.GetValue(), False)
            End If

            'load our table
            ucResults.GridView.BeginUpdate()
            ' Results table for the grid uses CrLf as its line break, while DrawMap builds the
            ' same table with an empty string and the KML export with Environment.NewLine.
            ucResults.GridControl.DataSource = Reports.Analyses.RQGenerator.CreateResultsFixedTable(m_Analysis, m_Analysis.SelectedFixedResultKey.GetValue(), LORDATIX.ControlChars.CrLf)
            ' Columns are regenerated from the new table each time, then formatted and sized to
            ' fit, all inside one BeginUpdate/EndUpdate pair.
            ucResults.GridView.PopulateColumns()
            ucResults.GridControl.UpdateColumnFormats()
            ucResults.GridView.BestFitColumns()
            ucResults.GridView.EndUpdate()


            'load our map
            If Me.Visible Then
                InitializeMap()
                DrawMap()
            End If
        Else
            ucResults.Clear()
        End If
    End Sub
#End Region

#Region " Map "
    ''' <summary>
    ''' Initializes the map, even if we aren't going to use i.e. loading the control before it's viewed
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub InitializeMap()
        ' Map is only built when the selected profiles have routes in the project files; otherwise
        ' the results control is initialized with the same arguments the constructor uses.
        If m_Analysis.SelectedProfiles.HasRoutes(Common.Application.Project.Files) Then
            ' Guard keeps the four map handlers from being added more than once while the map
            ' stays initialized.
            If ucResults.MapInitialized = False Then
                ucResults.Initialize(True, True, True)
                AddHandler ucResults.MapControl.ZoomChanged, AddressOf Me.Map_ZoomChanged
                AddHandler ucResults.MapControl.MapCenterChanged, AddressOf Me.Map_MapCenterChanged
                AddHandler ucResults.MapControl.ExportToKML, AddressOf Me.Map_ExportToKML
                AddHandler ucResults.MapControl.ExportToKMZ, AddressOf Me.Map_ExportToKMZ
            End If
        Else 'we haven't matched routes
            ucResults.Initialize(True, False, True)
        End If
    End Sub
    ''' <summary>
    ''' Draws our map
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub DrawMap()
        ' Without an initialized map there is nothing to draw on.
        If ucResults.MapInitialized = False Then
            Exit Sub
        End If
        ' Earlier overlays and markers are removed so redrawing after a result change does not
        ' stack old segments on the map.
        ucResults.MapControl.ClearOverlays()
        ucResults.MapControl.Markers.Clear()

        'add our nav items
        MapUtils.AddNavigationItems(ucResults.MapControl, m_Analysis.SelectedProfiles)

        'draw our map
        If m_Analysis.Analyzed Then
            ' String length converts to Boolean, so any non-empty result key draws and an empty
            ' key leaves only the navigation items.
            If m_Analysis.SelectedFixedResultKey.Length Then
                Dim ToolTipTemplate As System.Windows.DataTemplate = ucResults.MapControl.FindTemplate("ToolTipTemplate")
                ' Restores the zoom and centre stored in the analysis, which Map_ZoomChanged and
                ' Map_MapCenterChanged keep updated.
                ucResults.MapControl.SetView(m_Analysis.MapZoomLevel.GetValue(), m_Analysis.CenterLatitude.GetValue(), m_Analysis.CenterLongitude.GetValue())

                'draw our profiles
                Dim SPs As IEnumerable(Of Common.SelectedProfile) = m_Analysis.SelectedProfiles.Where(Function(a As Common.SelectedProfile) As Boolean
                                                                                                          ' Keeps the selected profiles whose file key equals
                                                                                                          ' the current result key; one file may appear in
                                                                                                          ' several selected profiles.
                                                                                                          Return (a.FileKey.GetValue() = m_Analysis.SelectedFixedResultKey.GetValue())
                                                                                                      End Function)
                Dim File As LORDATIX.Profiles.File = Common.Application.Project.Files(m_Analysis.SelectedFixedResultKey.GetValue())

                'add our profiles and start stop locations
                MapUtils.DrawStartStop(ucResults.MapControl, File, SPs.First().Expand(m_Analysis.FilesReadOnly).Section)

                'create them in the correct order i.e. the one that exceeds 
                Dim BlueShapeFill As MapShapeFill = New MapShapeFill()
                ' Segments within the threshold are blue, those exceeding it red, both 4 wide; the
                ' black fill is wider with round caps so a zero-length line draws as a dot.
                BlueShapeFill.Stroke = System.Windows.Media.Brushes.Blue
                BlueShapeFill.StrokeThickness = 4
                Dim RedShapeFill As MapShapeFill = New MapShapeFill()
                RedShapeFill.Stroke = System.Windows.Media.Brushes.Red
                RedShapeFill.StrokeThickness = 4
                Dim BlackShapeFill As MapShapeFill = New MapShapeFill()
                BlackShapeFill.Stroke = System.Windows.Media.Brushes.Black
                BlackShapeFill.StrokeThickness = 8
                BlackShapeFill.StrokeEndLineCap = System.Windows.Media.PenLineCap.Round
                BlackShapeFill.StrokeStartLineCap = System.Windows.Media.PenLineCap.Round
                BlackShapeFill.StrokeThickness = 8

                'get our data -- all data will come from the results table
                Dim Table As DataTable = Reports.Analyses.RQGenerator.CreateResultsFixedTable(m_Analysis, m_Analysis.SelectedFixedResultKey.GetValue(), String.Empty)

                ' Three tooltip fields every segment shape carries: start text, stop text and a
                ' list of value lines.
                Dim EPS As ExtendedPropertySet = New ExtendedPropertySet()
                EPS.RegisterProperty("Value1", "Value1", GetType(String), String.Empty)
                EPS.RegisterProperty("Value2", "Value2", GetType(String), String.Empty)
                EPS.RegisterProperty("AllValues", "AllValues", GetType(List(Of String)), Nothing)

                ' Loops over the segments of the first matching profile; the same index SS is used
                ' in ResultsFixed2, ResultsFixed3 and the other profiles, so those lists need at
                ' least as many segments.
                For SS As Integer = 0 To m_Analysis.CurrentRQIndex.ResultsFixed1(SPs.First().Key).SegmentStats.Count - 1

                    Dim ExceedsLimit As Boolean = False
                    Dim AllValues As List(Of String) = New List(Of String)
                    Dim Stats As SegmentStats = m_Analysis.CurrentRQIndex.ResultsFixed1(SPs.First().Key).SegmentStats(SS)
                    ' Invalid or left-out segments get no shape at all.
                    If Stats.Valid AndAlso Stats.LeaveOut = False Then
                        'span handling
                        Dim ED As ExtendedData = New ExtendedData(EPS)
                        ' Columns 0 and 1 of the results table supply the start and stop captions;
                        ' the values are location texts for the file.
                        ED.SetValue("Value1", Table.Columns(0).Caption & ": " & Common.Globals.LocationValueToText(File, Stats.StartIndex.GetValue()))
                        ED.SetValue("Value2", Table.Columns(1).Caption & ": " & Common.Globals.LocationValueToText(File, Stats.StopIndex.GetValue()))
                        ' With one matching profile, captions come from columns 3, 4 and 5 for
                        ' results 1, 2 and 3; for example if only ResultsFixed2 is non-empty, the
                        ' tooltip shows two lines from columns 3 and 4.
                        If SPs.Count = 1 Then
                            Dim OtherStats As SegmentStats
                            If Stats.ExceedsThreshold Then
                                ExceedsLimit = True
                            End If
                            AllValues.Add(Table.Columns(3).Caption & ": " & Stats.Value.ToString())

                            ' Count converts to Boolean, so the second and third results are only
                            ' added when they hold entries; any one of them exceeding the
                            ' threshold marks the segment.
                            If m_Analysis.CurrentRQIndex.ResultsFixed2.Count Then
                                OtherStats = m_Analysis.CurrentRQIndex.ResultsFixed2(SPs.First().Key).SegmentStats(SS)
                                If OtherStats.ExceedsThreshold Then
                                    ExceedsLimit = True
                                End If
                                AllValues.Add(Table.Columns(4).Caption & ": " & OtherStats.Value.ToString())
                            End If
                            If m_Analysis.CurrentRQIndex.ResultsFixed3.Count Then
                                OtherStats = m_Analysis.CurrentRQIndex.ResultsFixed3(SPs.First().Key).SegmentStats(SS)
                                If OtherStats.ExceedsThreshold Then
                                    ExceedsLimit = True
                                End If
                                AllValues.Add(Table.Columns(5).Caption & ": " & OtherStats.Value.ToString())
                            End If
                        Else
                            ' With several matching profiles, each profile's ResultsFixed1 value
                            ' takes the next column: three profiles use columns 3, 4 and 5.
                            Dim ColumnIndex As Integer = 3
                            For Each P As Common.SelectedProfile In SPs
                                Stats = m_Analysis.CurrentRQIndex.ResultsFixed1(P.Key).SegmentStats(SS)
                                If Stats.ExceedsThreshold Then
                                    ExceedsLimit = True
                                End If
                                AllValues.Add(Table.Columns(ColumnIndex).Caption & ": " & Stats.Value.ToString())
                                ColumnIndex += 1
                            Next
                        End If
                        ED.SetValue("AllValues", AllValues)

                        ' After the multi-profile loop, Stats holds the last profile's segment, so
                        ' its route is the one drawn; segments with no route points draw nothing.
                        If Stats.Route.Count Then
                            Dim MapLine As PolylineData = New PolylineData
                            MapLine.BeginInit()
                            MapLine.Points = New LocationCollection()
                            For Each Pt As System.Windows.Point In Stats.Route
                                ' Route points store longitude in X and latitude in Y; Location
                                ' takes latitude first.
                                MapLine.Points.Add(New Location(Pt.Y, Pt.X))
                            Next
                            ' Red if any value checked above exceeded its threshold, otherwise
                            ' blue.
                            If ExceedsLimit Then
                                MapLine.ShapeFill = RedShapeFill
                            Else
                                MapLine.ShapeFill = BlueShapeFill
                            End If
                            MapLine.ExtendedData = ED
                            MapLine.ToolTipTemplate = ToolTipTemplate
                            MapLine.EndInit()
                            ucResults.MapControl.AddShape(MapLine)


                            'we draw a black dot on the start and end of the line to show where the road starts and stops
                            Dim BlackDot As LineData = New LineData()
                            BlackDot.Point1 = New Location(Stats.Route.First.Y, Stats.Route.First.X)
                            BlackDot.Point2 = BlackDot.Point1
                            BlackDot.ShapeFill = BlackShapeFill
                            ' ZIndex 1 places the dots above shapes with a lower ZIndex.
                            BlackDot.ZIndex = 1
                            ucResults.MapControl.AddShape(BlackDot)

                            BlackDot = New LineData()
                            BlackDot.Point1 = New Location(Stats.Route.Last.Y, Stats.Route.Last.X)
                            BlackDot.Point2 = BlackDot.Point1
                            BlackDot.ShapeFill = BlackShapeFill
                            BlackDot.ZIndex = 1
                            ucResults.MapControl.AddShape(BlackDot)
                        End If
                    End If
                Next


                ' Legend matches the two segment colours used above.
                Dim Legend As List(Of Tuple(Of Color, String)) = New List(Of Tuple(Of Color, String))
                Legend.Add(New Tuple(Of Color, String)(Color.Blue, Win.Languages.Language.Threshold_NotExceeded))
                Legend.Add(New Tuple(Of Color, String)(Color.Red, Win.Languages.Language.Threshold_Exceeded))
                ucResults.MapControl.Legend = Utils.CreateLegend(New System.Collections.ObjectModel.ReadOnlyCollection(Of Tuple(Of Color, String))(Legend))
            End If
        End If
    End Sub
    ''' <summary>
    ''' Occurs when the map is exporting to KML
    ''' </summary>
    ''' <param name="FileName">Full path to KML file to be created</param>
    ''' <remarks></remarks>
    Private Sub Map_ExportToKML(ByVal FileName As String)
        ' Map export delegates file creation to the KML report code, which calls WriteKML with an
        ' output stream.
        Reports.KML.ToKML(Common.Application.Project, FileName, AddressOf WriteKML)
    End Sub
    ''' <summary>
    ''' Occurs when the map is exporting to KMZ
    ''' </summary>
    ''' <param name="FileName">Full path to KMZ file to be created</param>
    ''' <remarks></remarks>
    Private Sub Map_ExportToKMZ(ByVal FileName As String)
        ' Same writer callback as the KML export, passed to the KMZ routine.
        Reports.KML.ToKMZ(Common.Application.Project, FileName, AddressOf WriteKML)
    End Sub
    ''' <summary>
    ''' Occurs when the map zoom level is changed
    ''' </summary>
    ''' <param name="ZoomLevel">New zoom level</param>
    ''' <remarks></remarks>
    Private Sub Map_ZoomChanged(ByVal ZoomLevel As Integer)
        If m_Analysis IsNot Nothing Then
            ' Only writes when the zoom actually changed.
            If ZoomLevel <> m_Analysis.MapZoomLevel.GetValue() Then
                m_Analysis.MapZoomLevel.SetValue(ZoomLevel)
            End If
        End If
    End Sub
    ''' <summary>
    ''' Occurs when the map center is changed
    ''' </summary>
    ''' <param name="Latitude">New latitude.</param>
    ''' <param name="Longitude">New longitude.</param>
    ''' <remarks></remarks>
    Private Sub Map_MapCenterChanged(ByVal Latitude As Double, ByVal Longitude As Double)
        If m_Analysis IsNot Nothing Then
            ' The handler receives latitude and longitude and stores them into the analysis centre
            ' properties, which DrawMap passes back to SetView.
            m_Analysis.CenterLatitude.SetValue(Longitude)
            m_Analysis.CenterLongitude.SetValue(Latitude)
        End If
    End Sub
#End Region

#Region " ListView Control "
    ''' <summary>
    ''' Occurs when the chart is drawing on the print chart
    ''' </summary>
    ''' <param name="sender">Chart control</param>
    ''' <remarks></remarks>
    Private Sub Chart_DrawChartForPrinting(ByVal sender As LORDATIX.UI.Win.ChartEx)
        'load our chart
        If m_Analysis.RQIndex.GetValue() = Common.Analyses.RQ.RQIndexType.eRQType.RN Then
            ' Passes True where LoadResults passes False, so printing draws onto the print chart
            ' with that flag set.
            Win.Analyses.RQ.Charts.DrawFixedRN(sender, m_Analysis.SelectedFixedResultKey.GetValue(), True)
        Else
            Win.Analyses.RQ.Charts.DrawFixed(sender, m_Analysis.SelectedFixedResultKey.GetValue(), True)
        End If
    End Sub
    ''' <summary>
    ''' Occurs when the profile changes
    ''' </summary>
    ''' <param name="sender">Control</param>
    ''' <param name="e">EventArgs</param>
    ''' <remarks></remarks>
    Private Sub ddProfile_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles ddProfile.SelectedIndexChanged
        ' Ignores selection changes raised while UpdateData is rebuilding the list.
        If m_Status.Ready = False Then
            Exit Sub
        End If

        Dim dd As LORDATIX.UI.Win.DXComboBox3 = DirectCast(sender, LORDATIX.UI.Win.DXComboBox3)
        Utils.AddTrace(Me.Name, "Selection Changed", dd.SelectedStringItem().Text)

        ' The item value is the file key, which becomes the current result key before the display
        ' is reloaded.
        m_Analysis.SelectedFixedResultKey.SetValue(dd.SelectedStringItem().Value)
        LoadResults()
    End Sub
    Private Sub ucResults_FileNameRequested(ByRef FileName As String) Handles ucResults.FileNameRequested
        ' Default export name joins the project title, the selected file name, the ride quality
        ' analysis name and the fixed interval type name with underscores.
        FileName = Common.Application.Project.Title & "_" & Common.Application.Project.Files(m_Analysis.SelectedFixedResultKey.GetValue()).Name & "_" & My.Resources.Strings.AnalysisRideQuality & "_" & Common.Analyses.RQ.RQIntervalType.ToString(Common.Analyses.RQ.RQIntervalType.eRQIntervalType.Fixed)
    End Sub
#End Region

#Region " KML "
    ''' <summary>
    ''' Writes our KML data
    ''' </summary>
    ''' <param name="Project">Project.</param>
    ''' <param name="output">Stream to write to.</param>
    ''' <remarks></remarks>
    Private Sub WriteKML(ByVal Project As Common.Project, ByVal output As System.IO.Stream)
        ' Writer comes from the KML report helper, which owns any elements written before
        ' Document.
        Dim Writer As XmlWriter = Reports.KML.CreateXmlWriter(output)

        'create our file
        Writer.WriteStartElement("Document")
        ' Open set to 1 so the document starts expanded.
        Writer.WriteElementString("name", Project.Title)
        Writer.WriteElementString("open", "1")

        'write our styles
        Reports.KML.WriteStyle(Writer, "Red", Color.Red, 6)

        ' One folder per selected profile file key, holding section start/stop, fixed interval
        ' segments and events for that file.
        For Each FileKey As String In m_Analysis.SelectedProfiles.FileKeys
            Dim File As LORDATIX.Profiles.File = Project.Files(FileKey)
            Writer.WriteStartElement("Folder")
            Writer.WriteElementString("name", File.Name)

            ' The section drawn is the one the selected profiles name for this file key.
            Reports.KML.WriteSectionStartStop(Writer, File.Sections(m_Analysis.SelectedProfiles.GetSectionKey(FileKey)))

            'create fixed interval
            CreateFixedIntervalKML(Writer, File)

            'write our events
            Reports.KML.WriteEvents(Writer, File)
            ' Closes the per-file Folder.
            Writer.WriteEndElement()
        Next

        ' Closes Document and then one more element opened before this method by the writer
        ' helper.
        Writer.WriteEndElement()
        Writer.WriteEndElement()

        ' Closing the writer flushes the XML to the output stream before the export routine
        ' finishes the file.
        Writer.Close()
    End Sub
    ''' <summary>
    ''' Creates our fixed interval KML
    ''' </summary>
    ''' <param name="Writer">Writer</param>
    ''' <param name="File">File</param>
    ''' <remarks></remarks>
    Private Sub CreateFixedIntervalKML(ByVal Writer As XmlWriter, ByVal File As LORDATIX.Profiles.File)

        ' Reset to False for each segment before its values are checked.
        Dim ExceedsLimit As Boolean

        ' Table is only used here for column captions; values come straight from the segment
        ' statistics.
        Dim Table As DataTable = Reports.Analyses.RQGenerator.CreateResultsFixedTable(m_Analysis, File.Key.GetValue(), System.Environment.NewLine)
        Dim SPs As IEnumerable(Of Common.SelectedProfile) = m_Analysis.SelectedProfiles.Where(Function(a As Common.SelectedProfile) As Boolean
                                                                                                  Return (a.FileKey.GetValue() = File.Key.GetValue())
                                                                                              End Function)
        Dim Desc As StringBuilder = New StringBuilder
        Dim W As XmlWriter = Writer
        W.WriteStartElement("Folder")
        ' Folder name gets the threshold unit appended in short form with parentheses when the
        ' threshold has units.
        If m_Analysis.CurrentRQIndex.FixedThreshold.HasUnits Then
            W.WriteElementString("name", My.Resources.Strings.FixedInterval & m_Analysis.CurrentRQIndex.FixedThreshold.Unit.ToString(LORDATIX.eUnitFormat.ShortNameSpaceAndParantheses))
        Else
            W.WriteElementString("name", My.Resources.Strings.FixedInterval)
        End If

        'write our styles
        Reports.KML.WriteStyle(Writer, "Fixed_Interval_Exceed", Color.Red, 6)
        Reports.KML.WriteStyle(Writer, "Fixed_Interval", Color.Blue, 6)

        Dim Stats As SegmentStats
        ' Same segment walk as DrawMap, keyed on the first selected profile matching this file;
        ' First() throws if none match.
        For SS As Integer = 0 To m_Analysis.CurrentRQIndex.ResultsFixed1(SPs.First().Key).SegmentStats.Count - 1
            ExceedsLimit = False
            ' StringBuilder is reused across segments, so it is cleared before each description.
            Desc.Clear()
            Stats = m_Analysis.CurrentRQIndex.ResultsFixed1(SPs.First().Key).SegmentStats(SS)

            If Stats.Valid AndAlso Stats.LeaveOut = False Then
                W.WriteStartElement("Placemark")
                ' Placemark name is the start and stop location texts joined with a dash.
                W.WriteElementString("name", Common.Globals.LocationValueToText(File, Stats.StartIndex.GetValue()) & " - " & Common.Globals.LocationValueToText(File, Stats.StopIndex.GetValue()))
                ' Column choice follows DrawMap: results 1 to 3 use columns 3 to 5 for one
                ' profile, and each extra profile takes the next column when several match.
                If SPs.Count = 1 Then
                    If Stats.ExceedsThreshold Then
                        ExceedsLimit = True
                    End If
                    Desc.AppendLine(Table.Columns(3).Caption & ": " & Stats.Value.ToString())

                    If m_Analysis.CurrentRQIndex.ResultsFixed2.Count Then
                        Stats = m_Analysis.CurrentRQIndex.ResultsFixed2(SPs.First().Key).SegmentStats(SS)
                        If Stats.ExceedsThreshold Then
                            ExceedsLimit = True
                        End If
                        Desc.AppendLine(Table.Columns(4).Caption & ": " & Stats.Value.ToString())
                    End If
                    If m_Analysis.CurrentRQIndex.ResultsFixed3.Count Then
                        Stats = m_Analysis.CurrentRQIndex.ResultsFixed3(SPs.First().Key).SegmentStats(SS)
                        If Stats.ExceedsThreshold Then
                            ExceedsLimit = True
                        End If
                        Desc.AppendLine(Table.Columns(5).Caption & ": " & Stats.Value.ToString())
                    End If
                Else
                    Dim ColumnIndex As Integer = 3
                    For Each P As Common.SelectedProfile In SPs
                        Stats = m_Analysis.CurrentRQIndex.ResultsFixed1(P.Key).SegmentStats(SS)
                        If Stats.ExceedsThreshold Then
                            ExceedsLimit = True
                        End If
                        Desc.AppendLine(Table.Columns(ColumnIndex).Caption & ": " & Stats.Value.ToString())
                        ColumnIndex += 1
                    Next
                End If
                ' Exceeding segments are visible when the file opens; segments within the
                ' threshold are written hidden.
                If ExceedsLimit Then
                    W.WriteElementString("styleUrl", "#Fixed_Interval_Exceed")
                    W.WriteElementString("visibility", "1")
                Else
                    W.WriteElementString("styleUrl", "#Fixed_Interval")
                    W.WriteElementString("visibility", "0")
                End If
                W.WriteElementString("description", Desc.ToString())
                W.WriteStartElement("LineString")
                ' Lines follow the ground, so altitude is written as zero.
                W.WriteAttributeString("altitudeMode", "clampedToGround")
                W.WriteStartElement("coordinates")
                ' Route always comes from ResultsFixed1 of the first matching profile, whichever
                ' Stats was read last.
                For Each Pt As System.Windows.Point In m_Analysis.CurrentRQIndex.ResultsFixed1(SPs.First().Key).SegmentStats(SS).Route
                    ' KML order is longitude,latitude,altitude with space-separated tuples;
                    ' invariant culture keeps a dot decimal separator, so X=-1.5, Y=52.25 writes
                    ' "-1.5,52.25,0 ".
                    W.WriteValue(Pt.X.ToString(System.Globalization.CultureInfo.InvariantCulture) & "," & Pt.Y.ToString(System.Globalization.CultureInfo.InvariantCulture) & ",0 ")
                Next
                W.WriteEndElement() 'coordinates
                W.WriteEndElement() 'LineString
                W.WriteEndElement() 'Placemark
            End If
        Next

        ' Closes the fixed interval Folder opened at the start; WriteKML still owns and closes the
        ' writer.
        W.WriteEndElement() 'Folder
        W = Nothing
    End Sub
#End Region

End Class
End Namespace
