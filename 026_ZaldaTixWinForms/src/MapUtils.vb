' Holds the single shared Telerik map control and draws project data onto it: event markers as
' dots, start and stop pins, file routes and section polylines, plus navigation entries. CreateMap
' must run before any member that goes through GetMap (DrawFileRoute, DrawSection,
' RefreshProviders); DestroyMap disposes the control so the next CreateMap builds a new one.
' Overloads that take a selected-profile collection resolve each entry to a file (and section)
' through the current project, then pass it to the single-file overload. Coordinates are handled
' as latitude/longitude pairs, while Windows.Point values carry longitude in X and latitude in Y.
Imports System.Windows
Imports DevExpress.Utils
Imports DevExpress.XtraEditors
Imports Telerik.Windows.Controls.Map
Imports LORDATIX
Imports LORDATIX.Profiles
Imports LORDATIX.Properties
Imports LORDATIX.UI.Win


Namespace ZaldaTix.WinForms

  ''' <summary>
  ''' Shared-only helper; the private constructor keeps it from being instantiated.
  ''' </summary>
  Public NotInheritable Class MapUtils
    ''' <summary>
    ''' Lives from CreateMap until DestroyMap and is shared by every caller of GetMap.
    ''' </summary>
    Private Shared m_Map As MapControl
    Private Sub New()
    End Sub

    Friend Shared Function GetMap() As MapControl
      Return m_Map
    End Function

    ''' <summary>
    ''' Latitude is printed first with an N/S letter and its absolute value, while longitude keeps
    ''' its sign and gets no letter. For example, longitude -3.5 and latitude -40.25 give
    ''' "S40.250000, -3.500000" when the current culture uses a dot as decimal separator.
    ''' </summary>
    Friend Shared Function ConvertLocationToString(ByVal longitude As Double, _
                                                   ByVal latitude As Double) As String
      Dim lat As String
      Dim lon As String
      Dim dir As String = If(latitude < 0, "S", "N")

      lat = Math.Abs(latitude).ToString("F6", System.Globalization.CultureInfo.CurrentCulture)
      lon = longitude.ToString("F6", System.Globalization.CultureInfo.CurrentCulture)

      Return String.Format(System.Globalization.CultureInfo.CurrentCulture, "{0}{1}, {2}", dir, lat, lon)
    End Function

    Friend Shared Sub DrawEvents(ByVal map As MapControl, ByVal list As ZaldaTix.Common.SelectedProfileCollection, ByVal printing As Boolean)
      ' Each file key maps to a project file, whose markers are drawn by the single-file overload.
      For Each key As String In list.FileKeys
        DrawEvents(map, Common.Application.Project.Files(key), printing)
      Next
    End Sub

    Friend Shared Sub DrawEvents(ByVal map As MapControl, ByVal file As File, ByVal printing As Boolean)
      If file.EventMarkers.HasCoordinates Then
        ' The property set is registered once per file and shared by every marker's ExtendedData;
        ' the names registered here are the ones the tooltip format refers to with {::Name}.
        Dim extendedProperties As New ExtendedPropertySet
        extendedProperties.RegisterProperty("GPSEventMarker", "GPSEventMarker", GetType(String), String.Empty)
        extendedProperties.RegisterProperty("HasGPSEventMarker", "HasGPSEventMarker", GetType(Boolean), False)
        extendedProperties.RegisterProperty("FileName", "FileName", GetType(String), String.Empty)
        extendedProperties.RegisterProperty("Name", "Name", GetType(String), String.Empty)
        extendedProperties.RegisterProperty("Location", "Location", GetType(String), String.Empty)

        ' One fill instance is shared by all markers of the file, so changing it later would
        ' restyle them all.
        Dim gpsPointShapeFill = New MapShapeFill()
        gpsPointShapeFill.Stroke = New Media.SolidColorBrush(Media.Color.FromArgb(&HFF, &HFF, &H5F, &H5A))
        gpsPointShapeFill.StrokeEndLineCap = Media.PenLineCap.Round
        gpsPointShapeFill.StrokeStartLineCap = Media.PenLineCap.Round
        gpsPointShapeFill.StrokeThickness = 11

        ' Markers without coordinates are skipped, even when the file as a whole has some.
        For Each marker As EventMarker In From em In file.EventMarkers Where em.HasCoordinates
          Dim extendedData As New ExtendedData(extendedProperties)
          extendedData.SetValue("GPSEventMarker", marker.Key.GetValue())
          extendedData.SetValue("HasGPSEventMarker", True)
          extendedData.SetValue("FileName", file.Name)
          extendedData.SetValue("Name", marker.Text.GetValue())
          ' Location is rendered as the project's location label, followed by the marker's point
          ' index converted to text for this file.
          extendedData.SetValue("Location", Common.Application.Project.LocationText & ": " & Common.Globals.LocationValueToText(file, marker.PointIndex.GetValue()))

          Dim marquee As New Telerik.Windows.Controls.Map.LineData()
          Dim detailsLocation As New Telerik.Windows.Controls.Map.Location(marker.Latitude.GetValue(), marker.Longitude.GetValue())

          ' Both ends sit on the same location, so the thick stroke with round caps draws each
          ' marker as a dot.
          marquee.Point1 = detailsLocation
          marquee.Point2 = detailsLocation
          marquee.ExtendedData = extendedData
          marquee.ShapeFill = gpsPointShapeFill
          ' ZIndex 4 keeps markers above section lines, which use 1 to 3.
          marquee.ZIndex = 4
          marquee.ToolTipFormat = "{::GPSEventMarker}" & ControlChars.CrLf & _
                                  "{::Location}" & ControlChars.CrLf & _
                                  "{::FileName}"

          map.AddShape(marquee)
        Next
      End If

    End Sub

    Friend Shared Sub DrawStartStop(ByVal map As MapControl, ByVal list As Common.SelectedProfileCollection)
      If list.HasMappableData(Common.Application.Project.Files) Then
        ' Records file keys already drawn, so several selected profiles from the same file produce
        ' only one pair of pins, taken from the first such profile's section.
        Dim processedFiles As New HashSet(Of String)
        For Each csp As ZaldaTix.Common.SelectedProfile In list
          If Not processedFiles.Contains(csp.FileKey.GetValue()) Then
            processedFiles.Add(csp.FileKey.GetValue())
            ' Expand resolves the selected profile against the project files into its file and
            ' section.
            Dim es = csp.Expand(Common.Application.Project.Files.AsReadOnlyDictionary())
            DrawStartStop(map, es.File, es.Section)
          End If
        Next
      End If
    End Sub
    Friend Shared Sub DrawStartStop(ByVal map As MapControl, ByVal file As File, ByVal section As Section)
      ' Section pins are always drawn with printing set to False, and their tooltip prefix joins
      ' the file and section names.
      DrawStartStop(map, file.Name & " - " & section.Name, section.StartLatitude, section.StartLongitude, section.StopLatitude, section.StopLongitude, False)
    End Sub
    Friend Shared Sub DrawStartStop(ByVal map As MapControl, ByVal file As File, ByVal printing As Boolean)
      DrawStartStop(map, file.Name, file.StartLatitude.GetValue(), file.StartLongitude.GetValue(), file.StopLatitude.GetValue(), file.StopLongitude.GetValue(), printing)
    End Sub

    Private Shared Sub DrawStartStop(ByVal map As MapControl, _
      ByVal prefix As String, _
      ByVal startLatitude As Single, _
      ByVal startLongitude As Single, _
      ByVal stopLatitude As Single, _
      ByVal stopLongitude As Single, _
      ByVal printing As Boolean)

      ' A coordinate is treated as missing when either latitude or longitude is exactly zero, so a
      ' point lying on the equator or on the zero meridian gets no pin.
      If startLatitude <> 0 AndAlso startLongitude <> 0 Then
        ' The hotspot is given in pixels, so the pin image is anchored 3 pixels in and 18 pixels
        ' down rather than at its corner.
        Dim hotSpot As New Telerik.Windows.Controls.HotSpot()
        hotSpot.XUnits = Telerik.Windows.Controls.HotSpotUnit.Pixel
        hotSpot.YUnits = Telerik.Windows.Controls.HotSpotUnit.Pixel
        hotSpot.X = 3
        hotSpot.Y = 18

        Dim start As New Telerik.Windows.Controls.Map.MapPinPoint()
        If printing Then
          start.Cursor = Input.Cursors.Hand
        End If
        start.ImageSource = Utils.BitmapToImageSource(My.Resources.sk)
        ' The tag marks the pin as a start pin, so it can be told apart from the stop pin.
        start.Tag = eMapKeys.Start

        Dim toolTip As New System.Windows.Controls.ToolTip()
        toolTip.Content = prefix & ControlChars.CrLf & "Start"
        System.Windows.Controls.ToolTipService.SetToolTip(start, toolTip)

        Telerik.Windows.Controls.Map.MapLayer.SetHotSpot(start, hotSpot)

        ' AddMapPinPoint takes longitude before latitude.
        map.AddMapPinPoint(start, startLongitude, startLatitude, printing)
      End If

      If stopLatitude <> 0 AndAlso stopLongitude <> 0 Then
        Dim hotSpot As New Telerik.Windows.Controls.HotSpot()
        hotSpot.XUnits = Telerik.Windows.Controls.HotSpotUnit.Pixel
        hotSpot.YUnits = Telerik.Windows.Controls.HotSpotUnit.Pixel
        hotSpot.X = 3
        hotSpot.Y = 18

        Dim [stop] As New Telerik.Windows.Controls.Map.MapPinPoint()
        If printing Then
          [stop].Cursor = Input.Cursors.Hand
        End If
        [stop].ImageSource = Utils.BitmapToImageSource(My.Resources.sl)
        [stop].Tag = eMapKeys.Stop

        Dim toolTip As New System.Windows.Controls.ToolTip()
        toolTip.Content = prefix & ControlChars.CrLf & "Stop"
        System.Windows.Controls.ToolTipService.SetToolTip([stop], toolTip)

        Telerik.Windows.Controls.Map.MapLayer.SetHotSpot([stop], hotSpot)

        map.AddMapPinPoint([stop], stopLongitude, stopLatitude, printing)
      End If
    End Sub

    ''' <summary>
    ''' The two arrays are read in parallel by index; the loop runs over the longitude count, so the
    ''' latitude array must be at least as long. Draws on the shared map, which CreateMap must have
    ''' set up.
    ''' </summary>
    Friend Shared Sub DrawFileRoute(mapLongitudes As Single(), mapLatitudes As Single())
      Dim polyline As New Telerik.Windows.Controls.Map.PolylineData()
      ' BeginInit and EndInit wrap the point additions so the shape is built in one batch.
      polyline.BeginInit()
      polyline.Points = New Telerik.Windows.Controls.Map.LocationCollection()
      For i As Integer = 0 To mapLongitudes.Length - 1
        polyline.Points.Add(New Telerik.Windows.Controls.Map.Location(mapLatitudes(i), mapLongitudes(i)))
      Next
      polyline.ShapeFill = New MapShapeFill()
      polyline.ShapeFill.StrokeThickness = 9
      polyline.ShapeFill.Stroke = Media.Brushes.Gainsboro
      polyline.EndInit()
      GetMap.AddShape(polyline)
    End Sub

    Friend Shared Sub DrawSection(ByVal section As LORDATIX.Profiles.Section)
      If section.Route IsNot Nothing Then
        Dim polyLine = CreatePolyline(section.Route)
        polyLine.ShapeFill = New MapShapeFill()
        polyLine.ShapeFill.StrokeThickness = 6

        ' The stroke colour and ZIndex depend on the section type: Ignore (3) draws above Generic
        ' (2), which draws above every other type (1) coloured with the current chart template's
        ' background.
        Select Case section.Type.GetValue
          Case LORDATIX.Profiles.eSectionType.Generic
            polyLine.ShapeFill.Stroke = Media.Brushes.LightSkyBlue
            polyLine.ZIndex = 2

          Case LORDATIX.Profiles.eSectionType.Ignore
            polyLine.ShapeFill.Stroke = Media.Brushes.SandyBrown
            polyLine.ZIndex = 3

          Case Else
            polyLine.ShapeFill.Stroke = New Media.SolidColorBrush(Common.Application.Options.CurrentChartTemplate.BackgroundColor.ToMediaColor)
            polyLine.ZIndex = 1
        End Select

        GetMap.AddShape(polyLine)
      End If
    End Sub

    ''' <summary>
    ''' Each Point is read as X = longitude and Y = latitude, then swapped into Telerik's (latitude,
    ''' longitude) order.
    ''' </summary>
    Friend Shared Function CreatePolyline(ByVal locations As IEnumerable(Of Windows.Point)) As Telerik.Windows.Controls.Map.PolylineData
      Dim sectionRoute As New Telerik.Windows.Controls.Map.PolylineData()

      sectionRoute.BeginInit()
      sectionRoute.Points = New Telerik.Windows.Controls.Map.LocationCollection()
      For Each p In locations
        sectionRoute.Points.Add(New Telerik.Windows.Controls.Map.Location(p.Y, p.X))
      Next
      sectionRoute.EndInit()

      Return sectionRoute
    End Function

    Public Shared Sub CreateMap()
      ' The map is created only once, so the provider and key are read on the first call only; the
      ' metric setting below is applied again on every call.
      If m_Map Is Nothing Then
        m_Map = New MapControl(Common.Application.Options.SelectedMapProvider, Common.Application.Options.BingMapsKey)
      End If

      m_Map.UseMetric(Common.Application.Options.UseMetric)
    End Sub

    Public Shared Sub DestroyMap()
      If m_Map IsNot Nothing Then
        ' Clearing the field after Dispose lets a later CreateMap build a fresh control instead of
        ' returning a disposed one.
        m_Map.Dispose()
        m_Map = Nothing
      End If
    End Sub

    Friend Shared Sub AddNavigationItems(ByVal map As MapControl, list As ZaldaTix.Common.SelectedProfileCollection)
      For Each key As String In list.FileKeys
        AddNavigationItem(map, Common.Application.Project.Files(key))
      Next
    End Sub

    Friend Shared Sub AddNavigationItem(ByVal map As MapControl, file As File)
      ' A Nothing file is skipped, and no navigation item is added for it.
      If file Is Nothing = False Then
        Dim mapNav As New NavigationItem()
        mapNav.FileKey = file.Key.GetValue()
        ' A navigation item points at the file's start coordinate.
        mapNav.Latitude = file.StartLatitude.GetValue()
        mapNav.Longitude = file.StartLongitude.GetValue()
        mapNav.Name = file.Name
        map.NavigationItems.Add(mapNav)
      End If
    End Sub

    Friend Shared Sub SetDefaultLocation(ByVal list As ZaldaTix.Common.SelectedProfileCollection, ByVal latitude As TGDouble, ByVal longitude As TGDouble)
      ' Only fills the location when both values are zero. If no section has valid start
      ' coordinates, defaultLongLat stays the default Point (0,0), so zeros are written back.
      If latitude.GetValue() = 0 AndAlso longitude.GetValue() = 0 Then
        Dim defaultLongLat As Windows.Point
        For Each csp As ZaldaTix.Common.SelectedProfile In list
          Dim es = csp.Expand(Common.Application.Project.Files.AsReadOnlyDictionary())
          ' The first profile whose section has valid start coordinates wins, and later profiles
          ' are not expanded.
          If es.Section.HasValidStartCoordinates Then
            defaultLongLat = New Windows.Point(es.Section.StartLongitude, es.Section.StartLatitude)
            Exit For
          End If
        Next
        longitude.SetValue(defaultLongLat.X)
        latitude.SetValue(defaultLongLat.Y)
      End If
    End Sub

    Friend Shared Sub SetDefaultLocation(ByVal file As File, ByVal latitude As TGDouble, ByVal longitude As TGDouble)
      ' Filled from the file start only when both values are zero and the file reports a valid
      ' start coordinate; otherwise the values stay unchanged.
      If latitude.GetValue() = 0 AndAlso longitude.GetValue() = 0 AndAlso file.HasValidStartCoordinate Then
        longitude.SetValue(file.StartLongitude.GetValue())
        latitude.SetValue(file.StartLatitude.GetValue())
      End If
    End Sub
    ''' <summary>
    ''' Passes the current key to the existing map, so CreateMap must have run first.
    ''' </summary>
    Public Shared Sub RefreshProviders()
      MapUtils.GetMap().RefreshProviders(Common.Application.Options.BingMapsKey)
    End Sub
  End Class

End Namespace
