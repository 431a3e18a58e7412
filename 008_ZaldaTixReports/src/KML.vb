' Exports project data as KML, either as a plain file or zipped into a KMZ archive. ToKML and
' ToKMZ open the output stream and hand it to a caller-supplied callback, which does the actual
' writing. The callback is expected to get a writer from CreateXmlWriter, whose root kml element
' is left open. It then calls the Write helpers, each of which emits one or more complete
' Placemark, Folder or Style elements. Every coordinate is written as longitude,latitude with
' invariant culture, and export failures are logged through Instrumentation rather than thrown to
' the caller.
Imports System.Globalization
Imports System.IO
Imports System.Text
Imports System.Xml
Imports ICSharpCode.SharpZipLib.Zip
Imports LORDATIX
Imports LORDATIX.Properties
Imports XmlWriter = System.Xml.XmlWriter

Public NotInheritable Class KML

    ''' <summary>
    ''' The private constructor stops instances from being created, so the class is used only
    ''' through its shared members.
    ''' </summary>
    Private Sub New()

    End Sub

    ''' <summary>
    ''' FileMode.Create truncates any existing file. The Using block closes the stream even when the
    ''' callback throws, but the exception is only recorded, so a half-written file can remain and
    ''' the caller gets no signal.
    ''' </summary>
    Public Shared Sub ToKML(ByVal aoProject As Common.Project, ByVal asFile As String, ByVal aoFunction As Action(Of Common.Project, Stream))
        Try
            Using loStream As New FileStream(asFile, FileMode.Create, FileAccess.Write)
                aoFunction.Invoke(aoProject, loStream)
            End Using
        Catch ex As Exception
            Common.Instrumentation.AddException(ex, GetType(KML))
        End Try
    End Sub

    Public Shared Sub ToKMZ(ByVal aoProject As Common.Project, ByVal asFile As String,
                            ByVal aoFunction As Action(Of Common.Project, Stream))
        ' This is not a Using block, because closing the zip stream in Finally also closes this
        ' FileStream.
        Dim loStream As FileStream
        Dim loZip As ZipOutputStream = Nothing

        Try
            loStream = New FileStream(asFile, FileMode.Create, FileAccess.Write, FileShare.None)
            loZip = New ICSharpCode.SharpZipLib.Zip.ZipOutputStream(loStream)
            ' Zip64 extensions are turned off, so the archive and its entry are written in the
            ' basic zip format.
            loZip.UseZip64 = UseZip64.Off
            ' The entry must be opened before the callback runs, because every byte the callback
            ' writes to loZip becomes the content of doc.kml.
            loZip.PutNextEntry(New ICSharpCode.SharpZipLib.Zip.ZipEntry("doc.kml"))
            aoFunction.Invoke(aoProject, loZip)
        Catch ex As Exception
            Common.Instrumentation.AddException(ex, GetType(KML))
        Finally
            ' Closing the zip stream finishes the archive and releases the file, and it runs even
            ' after a logged failure. The null check covers a failure before the zip stream was
            ' created.
            If loZip IsNot Nothing Then
                loZip.Close()
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Returns a UTF-8, indented writer with the root element already started. The caller must end
    ''' that element or close the writer so the document is complete and flushed to the stream.
    ''' </summary>
    Public Shared Function CreateXmlWriter(ByVal aoStream As Stream) As XmlWriter
        Dim loSettings As New XmlWriterSettings
        loSettings.Encoding = Encoding.UTF8
        loSettings.Indent = True

        Dim loWriter As XmlWriter = XmlWriter.Create(aoStream, loSettings)
        loWriter.WriteStartElement("kml", "http://www.opengis.net/kml/2.2")
        ' The "xmlns" prefix with an empty namespace makes each call write a namespace declaration
        ' on the root, binding the gx, kml and atom prefixes for the rest of the document.
        loWriter.WriteAttributeString("xmlns", "gx", "", "http://www.google.com/kml/ext/2.2")
        loWriter.WriteAttributeString("xmlns", "kml", "", "http://www.opengis.net/kml/2.2")
        loWriter.WriteAttributeString("xmlns", "atom", "", "http://www.w3.org/2005/Atom")

        Return loWriter
    End Function

    ''' <summary>
    ''' Picks the end points from the first available source: the route, then logged coordinates,
    ''' then the stored start/stop values. If none applies, all four values stay 0, so both
    ''' placemarks land at 0,0.
    ''' </summary>
    Public Shared Sub WriteFileStartStop(ByVal aoWriter As XmlWriter, ByVal aoFile As Profiles.DataFile)
        Dim lnX1, lnY1, lnX2, lnY2 As Double
        If aoFile.HasRoute Then
            lnX1 = aoFile.RouteCoordinateX.First
            lnY1 = aoFile.RouteCoordinateY.First
            lnX2 = aoFile.RouteCoordinateX.Last
            lnY2 = aoFile.RouteCoordinateY.Last
        ElseIf aoFile.LoggedCoordinateX.Length > 0 AndAlso aoFile.LoggedCoordinateY.Length > 0 Then
            lnX1 = aoFile.LoggedCoordinateX.First
            lnY1 = aoFile.LoggedCoordinateY.First
            lnX2 = aoFile.LoggedCoordinateX.Last
            lnY2 = aoFile.LoggedCoordinateY.Last
        ElseIf aoFile.HasValidStartCoordinate AndAlso aoFile.HasValidStopCoordinate Then
            lnX1 = aoFile.StartLongitude.GetValue
            lnY1 = aoFile.StartLatitude.GetValue
            lnX2 = aoFile.StopLongitude.GetValue
            lnY2 = aoFile.StopLatitude.GetValue
        End If

        aoWriter.WriteStartElement("Placemark")
        aoWriter.WriteElementString("name", "Start")
        aoWriter.WriteStartElement("Point")
        ' Invariant culture keeps the decimal point a period, so a point is written as -97.5,30.25
        ' even under a comma-decimal locale.
        aoWriter.WriteElementString("coordinates", String.Format(CultureInfo.InvariantCulture,
                                                                 "{0},{1}", lnX1, lnY1))
        aoWriter.WriteEndElement() 'db:point
        aoWriter.WriteEndElement()
        aoWriter.WriteStartElement("Placemark")
        aoWriter.WriteElementString("name", "Stop")
        aoWriter.WriteStartElement("Point")
        aoWriter.WriteElementString("coordinates", String.Format(CultureInfo.InvariantCulture,
                                                                 "{0},{1}", lnX2, lnY2))
        aoWriter.WriteEndElement() 'db:point
        aoWriter.WriteEndElement()
    End Sub

    ''' <summary>
    ''' Wraps the start and stop placemarks in a Folder named after the section, so each section's
    ''' pair is grouped together in the output.
    ''' </summary>
    Public Shared Sub WriteSectionStartStop(ByVal aoWriter As XmlWriter, ByVal aoSection As Profiles.Section)
        aoWriter.WriteStartElement("Folder")
        aoWriter.WriteElementString("name", aoSection.Name)

        aoWriter.WriteStartElement("Placemark")
        aoWriter.WriteElementString("name", "Start")
        aoWriter.WriteStartElement("Point")
        aoWriter.WriteElementString("coordinates", String.Format(CultureInfo.InvariantCulture,
                                                                 "{0},{1}", aoSection.StartLongitude,
                                                                 aoSection.StartLatitude))
        aoWriter.WriteEndElement() 'db:point
        aoWriter.WriteEndElement()
        aoWriter.WriteStartElement("Placemark")
        aoWriter.WriteElementString("name", "Stop")
        aoWriter.WriteStartElement("Point")
        aoWriter.WriteElementString("coordinates", String.Format(CultureInfo.InvariantCulture,
                                                                 "{0},{1}", aoSection.StopLongitude,
                                                                 aoSection.StopLatitude))
        aoWriter.WriteEndElement() 'db:point
        aoWriter.WriteEndElement()
        aoWriter.WriteEndElement()
    End Sub

    ''' <summary>
    ''' The open value of 1 makes the folder appear expanded. A file without event markers still
    ''' produces an empty Events folder.
    ''' </summary>
    Public Shared Sub WriteEvents(ByVal aoWriter As XmlWriter, ByVal aoFile As Profiles.DataFile)
        aoWriter.WriteStartElement("Folder")
        aoWriter.WriteElementString("name", Languages.Strings.Events)
        aoWriter.WriteElementString("open", "1")
        For Each loEvent In aoFile.EventMarkers
            aoWriter.WriteStartElement("Placemark")
            aoWriter.WriteElementString("name", loEvent.Text.GetValue)
            aoWriter.WriteStartElement("Point")
            aoWriter.WriteElementString("coordinates", String.Format(CultureInfo.InvariantCulture,
                                                                     "{0},{1}", loEvent.Longitude.GetValue,
                                                                     loEvent.Latitude.GetValue))
            aoWriter.WriteEndElement() 'db:point
            aoWriter.WriteEndElement()
        Next
        aoWriter.WriteEndElement()
    End Sub

    ''' <summary>
    ''' The styleUrl #route resolves only if a Style with id route is also written, for example
    ''' through WriteStyle.
    ''' </summary>
    Public Shared Sub WriteRoute(ByVal aoWriter As XmlWriter, ByVal aoFile As Profiles.DataFile)
        aoWriter.WriteStartElement("Placemark")
        aoWriter.WriteElementString("name", "Route")

        aoWriter.WriteElementString("styleUrl", "#route")
        aoWriter.WriteStartElement("LineString")
        aoWriter.WriteElementString("altitudeMode", "relativeToGround")

        aoWriter.WriteStartElement("coordinates")
        ' UpperBound is inclusive, and the X array's bound also drives the Y lookups. Each point
        ' is emitted as "lon,lat,0 ", so the trailing space separates consecutive tuples.
        For lnPoint As Integer = 0 To aoFile.RouteCoordinateX.UpperBound
            aoWriter.WriteValue(String.Format(CultureInfo.InvariantCulture,
                                              "{0},{1},0 ",
                                              aoFile.RouteCoordinateX.GetValue(lnPoint),
                                              aoFile.RouteCoordinateY.GetValue(lnPoint)))
        Next
        aoWriter.WriteEndElement() 'db:coordinates

        aoWriter.WriteEndElement() ' lineString
        aoWriter.WriteEndElement() ' Placemark
    End Sub

    ''' <summary>
    ''' Unlike WriteRoute, the line's name, style and altitudes come from the section itself.
    ''' </summary>
    Public Shared Sub WriteSection(ByVal aoWriter As XmlWriter, ByVal aoSection As Profiles.Section, ByVal asStyle As String)
        Dim lsColor As String = ""
        ' These values go into the altitude slot of each coordinate. With relativeToGround,
        ' generic, full and ignore sections are raised 1, 2 and 3 above the ground.
        Select Case aoSection.Type.GetValue
            Case Profiles.eSectionType.Full
                lsColor = "2"
            Case Profiles.eSectionType.Ignore
                lsColor = "3"
            Case Profiles.eSectionType.Generic
                lsColor = "1"
        End Select
        ' Section types not listed above leave lsColor empty, so their tuples end in an empty
        ' altitude, as in "x,y, ".
        aoWriter.WriteStartElement("Placemark")
        aoWriter.WriteElementString("name", aoSection.Name)
        ' The styleUrl element is omitted when no style id is given, leaving the placemark with
        ' the viewer's default style.
        If asStyle.IsNotEmpty Then
            aoWriter.WriteElementString("styleUrl", "#" & asStyle)
        End If

        aoWriter.WriteStartElement("LineString")
        aoWriter.WriteElementString("altitudeMode", "relativeToGround")

        aoWriter.WriteStartElement("coordinates")
        ' A section without a route still writes an empty coordinates element, so the placemark
        ' structure stays complete.
        If aoSection.Route IsNot Nothing Then
            For Each loPoint In aoSection.Route
                aoWriter.WriteValue(String.Format(CultureInfo.InvariantCulture,
                                                  "{0},{1},{2} ", loPoint.X, loPoint.Y, lsColor))
            Next
        End If
        aoWriter.WriteEndElement() 'db:coordinates

        aoWriter.WriteEndElement() ' lineString
        aoWriter.WriteEndElement() ' Placemark
    End Sub

    ''' <summary>
    ''' Writes a reusable line style that placemarks reference as "#" plus asID.
    ''' </summary>
    Public Shared Sub WriteStyle(ByVal aoWriter As XmlWriter, ByVal asID As String, ByVal aoLineColor As Drawing.Color,
                                 ByVal aiLineWidth As Integer)
        ' add the style
        aoWriter.WriteStartElement("Style")
        aoWriter.WriteAttributeString("id", asID)
        aoWriter.WriteStartElement("LineStyle")
        ' KML reads line colours as hex in alpha-blue-green-red order, so the colour is converted
        ' with ToABGR before being formatted as hex.
        aoWriter.WriteElementString("color", aoLineColor.ToABGR.ToString("X", CultureInfo.InvariantCulture))
        aoWriter.WriteElementString("width", aiLineWidth.ToString(CultureInfo.InvariantCulture))
        aoWriter.WriteEndElement()
        aoWriter.WriteEndElement() ' </Style>
    End Sub

    ''' <summary>
    ''' Writes one line placemark per segment, with no enclosing folder, so an empty sequence writes
    ''' nothing. The name shows the segment's location range and the description shows asRQText with
    ''' the segment value.
    ''' </summary>
    Public Shared Sub WriteDefects(ByVal aoWriter As XmlWriter, ByVal aoFile As Profiles.DataFile,
                                   ByVal asRQText As String, ByVal aoSegments As IEnumerable(Of Common.SegmentStats))
        For Each loSegment In aoSegments
            aoWriter.WriteStartElement("Placemark")
            aoWriter.WriteElementString("name", Common.Workspace.Project.LocationText & ": " & Utils.LocationValueToText(aoFile, loSegment.StartIndex.GetValue) & _
                                        " to " & Utils.LocationValueToText(aoFile, loSegment.StopIndex.GetValue))
            aoWriter.WriteElementString("description", asRQText & ": " & loSegment.Value.ToString())

            aoWriter.WriteElementString("styleUrl", "#defect")
            aoWriter.WriteStartElement("LineString")
            ' tessellate is set to 1 so the line follows the ground surface between points, and
            ' every point is given altitude 0.
            aoWriter.WriteElementString("tessellate", "1")

            aoWriter.WriteStartElement("coordinates")
            For lnPoint As Integer = 0 To loSegment.Route.Count - 1
                aoWriter.WriteValue(String.Format(CultureInfo.InvariantCulture,
                                                  "{0},{1},0 ", loSegment.Route(lnPoint).X,
                                                  loSegment.Route(lnPoint).Y))
            Next
            aoWriter.WriteEndElement() 'db:coordinates

            aoWriter.WriteEndElement() 'db:LineString
            aoWriter.WriteEndElement() 'db:Placemark
        Next
    End Sub

End Class
