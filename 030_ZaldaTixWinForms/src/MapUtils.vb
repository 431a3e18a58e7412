' Static helpers that place project data on one shared map control, which CreateMap builds once
' and DestroyMap disposes. Drawing methods turn files, sections and selected profiles into map
' shapes and start/stop pins: event dots, route polylines and coloured section lines. Other
' methods add navigation entries and fill in default coordinates. Selection-based overloads
' resolve file keys through Workspace.Project.Files and then delegate to per-file or per-section
' overloads. DrawFileRoute and DrawSection draw onto the shared instance, so CreateMap must run
' before them, while the other methods take the map as an argument. Coordinates arrive as X =
' longitude and Y = latitude and are swapped into Location(latitude, longitude).
Imports System.ComponentModel
Imports LORDATIX.Profiles

Imports ZaldaTix.Common
Imports ZaldaTix.Reports
Imports ZaldaTix.Wpf.Map

Imports System.Globalization
Imports System.Windows.Media
Imports Telerik.Windows.Controls
Imports Telerik.Windows.Controls.Map
Imports RalteDex.Maps.Azure.Render

Imports System.Windows.Controls
Imports System.Windows
Imports System.Windows.Input

Public NotInheritable Class MapUtils

#Region " Constants "

    ''' <summary>
    ''' Tag values set on the start and stop pins so code that later inspects a pin can tell the two
    ''' apart.
    ''' </summary>
    Friend Const MapKeyStart As String = "start"
    Friend Const MapKeyStop As String = "stop"

#End Region

    Private Sub New()
    End Sub

#Region " Properties "

    ''' <summary>
    ''' The single shared map, Nothing until CreateMap runs and again after DestroyMap.
    ''' </summary>
    Private Shared moMap As MapControl

    ''' <summary>
    ''' Returns Nothing before CreateMap, so DrawFileRoute and DrawSection, which draw through this
    ''' property, depend on the map having been created.
    ''' </summary>
    Friend Shared ReadOnly Property MapInstance As MapControl
        Get
            Return MapUtils.moMap
        End Get
    End Property

#End Region

#Region " Methods "

    ''' <summary>
    ''' Prints longitude before latitude, the reverse of the parameter order, with six decimals in
    ''' the current culture; e.g. latitude 51.5 and longitude -0.12 give "Location: -0.120000
    ''' 51.500000", or "-0,120000 51,500000" where the comma is the decimal separator.
    ''' </summary>
    Friend Shared Function ConvertLocationToString(afLatitude As Double,
                                                   afLongitude As Double) As String
        Dim lsLongitude As String = afLongitude.ToString("0.000000", CultureInfo.CurrentCulture)
        Dim lsLatitude As String = afLatitude.ToString("0.000000", CultureInfo.CurrentCulture)
        Return String.Format("Location: {0} {1}", lsLongitude, lsLatitude)
    End Function

#Region " Events "

    ''' <summary>
    ''' Does nothing unless the selection reports mappable data; otherwise draws the event markers
    ''' of every file the selection refers to, looking each file up by key.
    ''' </summary>
    Friend Shared Sub DrawEvents(aoMap As MapControl,
                                 aoProfiles As SelectedProfileCollection)
        If aoProfiles.HasMappableData(Workspace.Project.Files) Then
            For Each lsKey As String In aoProfiles.FileKeys
                MapUtils.DrawEvents(aoMap, Workspace.Project.Files(lsKey))
            Next
        End If
    End Sub

    ''' <summary>
    ''' Each event with coordinates becomes a zero-length line whose two points are the event
    ''' location; with round caps and an 11 px stroke it renders as a round dot. All dots share one
    ''' property schema and one fill, but each gets its own ExtendedData values.
    ''' </summary>
    Friend Shared Sub DrawEvents(aoMap As MapControl,
                                 aoFile As DataFile)
        If aoFile.EventMarkers.HasCoordinates Then
            Dim loShape As LineData

            Dim loEventExtendedProperties As New ExtendedPropertySet()
            ' The names registered here must match the SetValue keys below and the placeholders in
            ' ToolTipFormat.
            loEventExtendedProperties.RegisterProperty("Key", "Key", GetType(String), String.Empty)
            'marks the shape as having a context menu so it will appear on right-click
            loEventExtendedProperties.RegisterProperty("ContextMenu", "ContextMenu", GetType(Boolean), False)
            loEventExtendedProperties.RegisterProperty("FileName", "FileName", GetType(String), String.Empty)
            loEventExtendedProperties.RegisterProperty("EventText", "EventText", GetType(String), String.Empty)
            loEventExtendedProperties.RegisterProperty("EventLocation", "EventLocation", GetType(String), String.Empty)

            Dim loEventShapeFill As New MapShapeFill()
            loEventShapeFill.Stroke = New SolidColorBrush(Color.FromArgb(255, 255, 95, 90))
            loEventShapeFill.StrokeEndLineCap = PenLineCap.Round
            loEventShapeFill.StrokeStartLineCap = PenLineCap.Round
            loEventShapeFill.StrokeThickness = 11

            ' Filters again per event, because the file-level coordinate check passing does not
            ' mean every single event has coordinates.
            For Each loEvent In aoFile.EventMarkers.Where(Function(aoEvent) aoEvent.HasCoordinates)
                Dim loEventExtendedData As New ExtendedData(loEventExtendedProperties)
                loEventExtendedData.SetValue("Key", loEvent.Key.GetValue)
                loEventExtendedData.SetValue("ContextMenu", True)
                loEventExtendedData.SetValue("FileName", aoFile.Name)
                loEventExtendedData.SetValue("EventText", loEvent.Text.GetValue)
                ' Combines the project's location label with the location text for the event's
                ' point index in this file.
                loEventExtendedData.SetValue("EventLocation", Workspace.Project.LocationText & ": " & Reports.Utils.LocationValueToText(aoFile, loEvent.PointIndex.GetValue))
                loShape = New LineData
                Dim loLocation = New Location(loEvent.Latitude.GetValue, loEvent.Longitude.GetValue)
                loShape.Point1 = loLocation
                loShape.Point2 = loLocation
                loShape.ExtendedData = loEventExtendedData
                loShape.ShapeFill = loEventShapeFill

                ' Z-index 4 keeps the dots above the section lines drawn by DrawSection, which use
                ' 1 to 3.
                loShape.ZIndex = 4

                ' The placeholders are filled from the ExtendedData fields of the same names,
                ' giving a three-line tip of file, event text and location.
                loShape.ToolTipFormat = "{FileName}" & vbCrLf & "{EventText}" & vbCrLf & "{EventLocation}"

                aoMap.AddShape(loShape)
            Next
        End If
    End Sub

#End Region

    ''' <summary>
    ''' Only the first selected section of each file is expanded and drawn; later sections of the
    ''' same file are skipped by the key set.
    ''' </summary>
    Friend Shared Sub DrawStartStop(aoMap As MapControl,
                                    aoSelections As SelectedProfileCollection)
        If aoSelections.HasMappableData(Workspace.Project.Files) Then

            'Each file should only be drawn once, even if it was split up into
            'multiple sections during selection.
            Dim loFileKeys As HashSet(Of String) = New HashSet(Of String)
            For Each loSection As SelectedProfile In aoSelections
                If Not loFileKeys.Contains(loSection.FileKey.GetValue) Then
                    loFileKeys.Add(loSection.FileKey.GetValue)
                    ' Expand resolves the selected profile against the project's files to get the
                    ' actual file and section objects.
                    Dim loSelection As ExpandedSelection = loSection.Expand(Workspace.Project.Files.AsReadOnlyDictionary)
                    DrawStartStop(aoMap, loSelection.File, loSelection.Section)
                End If
            Next
        End If
    End Sub

    ''' <summary>
    ''' The pins are titled "file - section" and are always drawn non-interactive.
    ''' </summary>
    Friend Shared Sub DrawStartStop(aoMap As MapControl,
                                    aoFile As DataFile,
                                    aoSection As Section)

        'These won't be visible on the map, so these are mostly helpful as start/stop
        'indicators when right-clicking on an area of the map with no profile data.
        MapUtils.DrawStartStop(aoMap,
                               aoFile.Name & " - " & aoSection.Name,
                               aoSection.StartLatitude, aoSection.StartLongitude,
                               aoSection.StopLatitude, aoSection.StopLongitude,
                               False)

    End Sub

    ''' <summary>
    ''' Picks one coordinate source in priority order: the planned route, then the logged track,
    ''' then the stored start/stop values. For the two arrays, the first and last points give start
    ''' and stop; e.g. route X {10, 11, 12} and Y {50, 51, 52} give a start of lat 50, lon 10 and a
    ''' stop of lat 52, lon 12.
    ''' </summary>
    Friend Shared Sub DrawStartStop(aoMap As MapControl,
                                    aoFile As DataFile)

        If aoFile.HasRoute = True Then
            DrawStartStop(aoMap, aoFile.Name, aoFile.RouteCoordinateY.First, aoFile.RouteCoordinateX.First, aoFile.RouteCoordinateY.Last, aoFile.RouteCoordinateX.Last, False)
        ElseIf aoFile.LoggedCoordinateX.Length > 0 AndAlso aoFile.LoggedCoordinateY.Length > 0 Then
            DrawStartStop(aoMap, aoFile.Name, aoFile.LoggedCoordinateY.First, aoFile.LoggedCoordinateX.First, aoFile.LoggedCoordinateY.Last, aoFile.LoggedCoordinateX.Last, False)
        Else
            ' The stored coordinates are used only when both are valid; otherwise no pins are
            ' drawn for this file.
            If aoFile.HasValidStartCoordinate AndAlso aoFile.HasValidStopCoordinate Then
                DrawStartStop(aoMap, aoFile.Name, aoFile.StartLatitude.GetValue, aoFile.StartLongitude.GetValue, aoFile.StopLatitude.GetValue, aoFile.StopLongitude.GetValue, False)
            End If
        End If

    End Sub

    ''' <summary>
    ''' Public-facing overload that always draws non-interactive pins.
    ''' </summary>
    Friend Shared Sub DrawStartStop(aoMap As MapControl,
                                    aFileName As String,
                                    afStartLatitude As Double,
                                    afStartLongitude As Double,
                                    afStopLatitude As Double,
                                    afStopLongitude As Double)

        DrawStartStop(aoMap, aFileName,
                      afStartLatitude, afStartLongitude,
                      afStopLatitude, afStopLongitude,
                      False)
    End Sub

    ''' <summary>
    ''' Each pin is drawn only when both of its coordinates are nonzero, so a point with either
    ''' value at 0 counts as absent; e.g. a start at latitude 0, longitude 12 gets no start pin,
    ''' while its stop pin is still drawn.
    ''' </summary>
    Private Shared Sub DrawStartStop(aoMap As MapControl,
                                     asTitle As String,
                                     afStartLatitude As Double,
                                     afStartLongitude As Double,
                                     afStopLatitude As Double,
                                     afStopLongitude As Double,
                                     abAllowInteraction As Boolean)

        Dim loPin As MapPinPoint
        Dim loTip As ToolTip
        Dim loHotSpot As HotSpot

        If afStartLatitude <> 0 AndAlso afStartLongitude <> 0 Then

            ' The pixel-unit hot spot (3, 18) is the point of the 16 px pin image that sits on the
            ' coordinate.
            loHotSpot = New HotSpot()
            loHotSpot.XUnits = HotSpotUnit.Pixels
            loHotSpot.YUnits = HotSpotUnit.Pixels
            loHotSpot.X = 3
            loHotSpot.Y = 18

            loPin = New MapPinPoint()
            ' The hand cursor is shown only when interaction is allowed; the same flag is passed
            ' on to AddMapPinPoint.
            If abAllowInteraction Then
                loPin.Cursor = Cursors.Hand
            End If
            loPin.ImageSource = Utils.BitmapToImageSource(My.Resources.Start_16)
            loPin.Tag = MapKeyStart

            loTip = New ToolTip
            loTip.Content = asTitle & vbCrLf & "Start"
            ToolTipService.SetToolTip(loPin, loTip)

            MapLayer.SetHotSpot(loPin, loHotSpot)
            ' AddMapPinPoint takes longitude before latitude.
            aoMap.AddMapPinPoint(loPin, afStartLongitude, afStartLatitude, abAllowInteraction)
        End If

        If afStopLatitude <> 0 AndAlso afStopLongitude <> 0 Then

            loHotSpot = New HotSpot()
            loHotSpot.XUnits = HotSpotUnit.Pixels
            loHotSpot.YUnits = HotSpotUnit.Pixels
            loHotSpot.X = 3
            loHotSpot.Y = 18

            loPin = New MapPinPoint()
            If abAllowInteraction Then
                loPin.Cursor = Cursors.Hand
            End If
            loPin.ImageSource = Utils.BitmapToImageSource(My.Resources.Stop_16)
            loPin.Tag = MapKeyStop

            loTip = New ToolTip
            loTip.Content = asTitle & vbCrLf & "Stop"
            ToolTipService.SetToolTip(loPin, loTip)

            MapLayer.SetHotSpot(loPin, loHotSpot)
            aoMap.AddMapPinPoint(loPin, afStopLongitude, afStopLatitude, abAllowInteraction)
        End If

    End Sub

    ''' <summary>
    ''' Draws the route twice, first a 10 px black line and then an 8 px line in the given brush,
    ''' leaving a 1 px black edge on each side. afX holds longitudes and afY latitudes as parallel
    ''' arrays; the loop is bounded by afX, so afY must be at least as long.
    ''' </summary>
    Friend Shared Sub DrawFileRoute(ByVal afX() As Double,
                                    ByVal afY() As Double,
                                    ByVal aFillBrush As Brush)
        Dim loPolyline As PolylineData

        loPolyline = New PolylineData
        ' BeginInit/EndInit bracket the setup of the points and fill.
        loPolyline.BeginInit()
        loPolyline.Points = New LocationCollection
        For lnIndex As Integer = 0 To afX.Length - 1
            loPolyline.Points.Add(New Location(afY(lnIndex), afX(lnIndex)))
        Next
        loPolyline.ShapeFill = New MapShapeFill
        loPolyline.ShapeFill.StrokeThickness = 10
        loPolyline.ShapeFill.Stroke = Brushes.Black
        loPolyline.EndInit()
        MapUtils.MapInstance.AddShape(loPolyline)

        ' Added after the black outline so it layers above it.
        loPolyline = New PolylineData
        loPolyline.BeginInit()
        loPolyline.Points = New LocationCollection
        For lnIndex As Integer = 0 To afX.Length - 1
            loPolyline.Points.Add(New Location(afY(lnIndex), afX(lnIndex)))
        Next
        loPolyline.ShapeFill = New MapShapeFill
        loPolyline.ShapeFill.StrokeThickness = 8
        loPolyline.ShapeFill.Stroke = aFillBrush
        loPolyline.EndInit()
        MapUtils.MapInstance.AddShape(loPolyline)
    End Sub

    ''' <summary>
    ''' Sections without a route draw nothing. Colour and z-index depend on the section type: Ignore
    ''' is sandy brown at 3, Generic is light sky blue at 2, and any other type is white at 1. All
    ''' of these sit below the event dots at 4.
    ''' </summary>
    Friend Shared Sub DrawSection(ByVal aoSection As Section)
        If aoSection.Route IsNot Nothing Then
            ' CreatePolyline builds only the points, so the fill is set here.
            Dim loRouteShape As PolylineData = CreatePolyline(aoSection.Route)
            loRouteShape.ShapeFill = New MapShapeFill
            loRouteShape.ShapeFill.StrokeThickness = 8

            Select Case aoSection.Type.GetValue
                Case eSectionType.Generic
                    loRouteShape.ShapeFill.Stroke = Brushes.LightSkyBlue
                    loRouteShape.ZIndex = 2
                Case eSectionType.Ignore
                    loRouteShape.ShapeFill.Stroke = Brushes.SandyBrown
                    loRouteShape.ZIndex = 3
                Case Else
                    loRouteShape.ShapeFill.Stroke = Brushes.White
                    loRouteShape.ZIndex = 1
            End Select
            MapUtils.MapInstance.AddShape(loRouteShape)
        End If
    End Sub

    ''' <summary>
    ''' Converts each point, X being longitude and Y latitude, into a Location; the fill is left
    ''' unset for the caller, and an empty route gives a polyline with no points.
    ''' </summary>
    Friend Shared Function CreatePolyline(ByVal aoRoute As IEnumerable(Of LORDATIX.PointD)) As PolylineData
        Dim loPolyline As PolylineData
        loPolyline = New PolylineData
        loPolyline.BeginInit()
        loPolyline.Points = New LocationCollection
        For Each loLocation In aoRoute
            loPolyline.Points.Add(New Location(loLocation.Y, loLocation.X))
        Next
        loPolyline.EndInit()
        Return loPolyline
    End Function

    ''' <summary>
    ''' Builds the map only once; later calls ignore their arguments until DestroyMap clears it. The
    ''' map provider and metric setting are read from the workspace options at creation time only.
    ''' </summary>
    Public Shared Sub CreateMap(aMapKey As String,
                                ByVal aInstrumentation As Instrumentation,
                                ByVal aAttributionService As AzureAttributionService)
        If moMap Is Nothing Then
            Dim loProviderManagers As ProviderManagerCollection = New ProviderManagerCollectionBuilder(aMapKey).Build
            moMap = New MapControl(Workspace.Options.SelectedMapProvider, loProviderManagers, aInstrumentation, aAttributionService)
            moMap.Metric = Workspace.Options.UseMetric
        End If
    End Sub

    ''' <summary>
    ''' Disposes the map and clears the field so that the next CreateMap builds a fresh one; a call
    ''' with no map does nothing.
    ''' </summary>
    Public Shared Sub DestroyMap()
        If moMap IsNot Nothing Then
            moMap.Dispose()
            moMap = Nothing
        End If
    End Sub

    ''' <summary>
    ''' Adds one navigation item per file: keys already present are skipped, so the first selected
    ''' section of each file supplies the position.
    ''' </summary>
    Friend Shared Sub AddNavigationItems(aoMap As MapControl,
                                         aoSelections As SelectedProfileCollection)
        For Each loSection As SelectedProfile In aoSelections
            Dim lsKey As String = loSection.FileKey.GetValue
            If Not aoMap.NavigationItems.Contains(lsKey) Then
                MapUtils.AddNavigationItem(aoMap,
                                           Workspace.Project.Files(lsKey),
                                           loSection.SectionKey.GetValue)
            End If
        Next
    End Sub

    Friend Shared Sub AddNavigationItem(aoMap As MapControl,
                                        aoFile As DataFile,
                                        aSectionKey As String)
        If aoFile IsNot Nothing Then
            ' Looks the section up by key within the file.
            MapUtils.AddNavigationItem(aoMap, aoFile, aoFile.Sections(aSectionKey))
        End If
    End Sub

    Friend Shared Sub AddNavigationItem(aoMap As MapControl,
                                        aoFile As DataFile,
                                        aSection As Section)
        If aoFile IsNot Nothing Then
            ' The item is keyed by the file key, which is what the Contains check in
            ' AddNavigationItems compares against, and it is placed at the section's start.
            Dim loItem As NavigationItem = New NavigationItem
            loItem.Key = aoFile.Key.GetValue
            loItem.Latitude = aSection.StartLatitude
            loItem.Longitude = aSection.StartLongitude
            loItem.Name = aoFile.Name
            aoMap.NavigationItems.Add(loItem)
        End If
    End Sub

    ''' <summary>
    ''' Fills the coordinates only when both are currently 0, using the start of the first selected
    ''' section that has a valid start. If none has one, the point keeps its default of (0, 0) and
    ''' zeros are written back. X carries longitude and Y latitude.
    ''' </summary>
    Friend Shared Sub SetDefaultLocation(aoSelection As SelectedProfileCollection, aoLatitude As LORDATIX.Properties.TGDouble, aoLongitude As LORDATIX.Properties.TGDouble)
        If aoLatitude.GetValue = 0 AndAlso aoLongitude.GetValue = 0 Then
            Dim loLocation As Point
            For Each loSelectedSection As SelectedProfile In aoSelection
                Dim loSelection As ExpandedSelection = loSelectedSection.Expand(Workspace.Project.Files.AsReadOnlyDictionary)
                If loSelection.Section.HasValidStartCoordinates Then
                    loLocation = New Point(loSelection.Section.StartLongitude, loSelection.Section.StartLatitude)
                    Exit For
                End If
            Next
            aoLongitude.SetValue(loLocation.X)
            aoLatitude.SetValue(loLocation.Y)
        End If
    End Sub

    ''' <summary>
    ''' Takes the first route point, else the first logged point, else the stored start. Unlike the
    ''' selection overload it overwrites existing values regardless, and it leaves them unchanged
    ''' when no source applies.
    ''' </summary>
    Friend Shared Sub SetDefaultLocation(aFile As DataFile, aoLatitude As LORDATIX.Properties.TGDouble, aoLongitude As LORDATIX.Properties.TGDouble)
        If aFile.RouteCoordinateX.Length > 0 AndAlso aFile.RouteCoordinateY.Length > 0 Then
            aoLatitude.SetValue(aFile.RouteCoordinateY.GetValue(0))
            aoLongitude.SetValue(aFile.RouteCoordinateX.GetValue(0))
        ElseIf aFile.LoggedCoordinateX.Length > 0 AndAlso aFile.LoggedCoordinateY.Length > 0 Then
            aoLatitude.SetValue(aFile.LoggedCoordinateY.GetValue(0))
            aoLongitude.SetValue(aFile.LoggedCoordinateX.GetValue(0))
        ElseIf aFile.HasValidStartCoordinate Then
            aoLatitude.SetValue(aFile.StartLatitude.GetValue)
            aoLongitude.SetValue(aFile.StartLongitude.GetValue)
        End If
    End Sub


#End Region

End Class
