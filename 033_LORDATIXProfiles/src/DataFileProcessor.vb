''' <summary>
''' Finishes a loaded DataFile in place so it is ready to use. It normalises profile types, applies
''' the file-level temperature and speed units to their channels, and builds sections from paired
''' event markers. It then derives distance, milepost, lengths, validated coordinates and the UTM
''' zone, and ends with per-section paths and a thumbnail. SourceFile holds the file only while
''' ProcessFile runs, so CreateSections can reach it without a parameter. Sections must exist before
''' lengths and paths are handled, which is why CreateSections runs right after the unit step.
''' </summary>
Public Class DataFileProcessor

#Region " Properties "

    ''' <summary>
    ''' Set at the start of ProcessFile and reset to Nothing at its end; CreateSections reads it, so
    ''' it holds a file only during a ProcessFile call.
    ''' </summary>
    Private Property SourceFile As DataFile

    ''' <summary>
    ''' When False, no thumbnail is drawn; a thumbnail the file already has is kept either way.
    ''' </summary>
    Public Property AllowThumbnailCreation As Boolean = True

#End Region

#Region " Methods "

    ''' <summary>
    ''' Returns nothing and changes aFile directly. Distance is built only when the file has none,
    ''' but milepost is rebuilt on every call. A thumbnail is made only when none exists and
    ''' AllowThumbnailCreation is True.
    ''' </summary>
    Public Sub ProcessFile(ByVal aFile As DataFile)

        ' Stored so the parameterless CreateSections works on this same file.
        SourceFile = aFile

        ' there are two placeholders
        ' a typeless placeholder and a section-ending placeholder
        ' this conforms to the corresponding IO clean up process
        SourceFile.Profiles.CleanTypes()

        Dim oUnit As LORDATIX.Units.eUnit

        ' One value from TempUnit drives both temperature channels, and one from SpeedUnit drives
        ' both speed channels, so the four channels follow the file-level settings.
        oUnit = SourceFile.TempUnit.GetValue()
        SourceFile.AmbientTemp.SetUnit(oUnit, False)
        SourceFile.SurfaceTemp.SetUnit(oUnit, False)

        oUnit = SourceFile.SpeedUnit.GetValue()
        SourceFile.VehicleSpeed.SetUnit(oUnit, False)
        SourceFile.WindSpeed.SetUnit(oUnit, False)

        ' Sections
        CreateSections()

        ' File.Distance
        If SourceFile.Distance.Length = 0 Then SourceFile.CreateDistanceArray()

        ' File.Milepost
        SourceFile.CreateMilepostArray()

        ' update lengths
        SourceFile.UpdateLengths()

        ' validate coordinates
        SourceFile.ValidateCoordinates()

        ' set Utm properties
        UpdateUtmProperties(SourceFile)

        ' create paths
        If SourceFile.HasRoute Then

            ' A path is created only when the file has a route, and then only for sections whose
            ' start and stop coordinates are both valid; every other section gets no path.
            For Each section In SourceFile.Sections _
              .Where(Function(aoSection As Section) aoSection.HasValidStartCoordinates AndAlso aoSection.HasValidStopCoordinates)

                section.CreatePath(SourceFile)

            Next

        End If


        ' create thumbnail
        If SourceFile.Thumbnail Is Nothing AndAlso AllowThumbnailCreation Then

            ' CreateThumbnail returns Nothing if the bitmap could not be created, so Thumbnail can
            ' still be Nothing afterwards.
            SourceFile.Thumbnail = Utils.CreateThumbnail(SourceFile)

        End If

        ' kill file object
        SourceFile = Nothing

    End Sub

    ''' <summary>
    ''' Turns event markers into sections in one pass. Each of the three start kinds opens a pending
    ''' section, and its matching stop closes it. Each kind has its own pending slot, so sections of
    ''' different kinds may overlap. A second start of the same kind before its stop replaces the
    ''' first. Afterwards the method makes sure a whole-file Full section exists, sorts the
    ''' sections, repairs the default key and drops the consumed keys, names and section markers.
    ''' </summary>
    Private Sub CreateSections()

        Dim liIndex As Integer
        ' Counts sections of all three kinds built from markers; it is the index into
        ' SectionNames.
        Dim liSectionIndex As Integer

        Dim loSectionLeaveOut As Section = Nothing
        Dim loSectionFull As Section = Nothing
        Dim loSection As Section = Nothing

        ' Markers are taken in collection order, so a stop pairs with the latest start of its kind
        ' seen before it.
        For Each eventMarker In SourceFile.EventMarkers

            liIndex = eventMarker.PointIndex.GetValue()

            Select Case eventMarker.Type.GetValue()

                Case eEventType.IgnoreStart
                    loSectionLeaveOut = New Section()
                    loSectionLeaveOut.StartIndex = liIndex
                    loSectionLeaveOut.StartLatitude = eventMarker.Latitude.GetValue()
                    loSectionLeaveOut.StartLongitude = eventMarker.Longitude.GetValue()

                Case eEventType.IgnoreStop

                    ' A stop with no pending start, or with an index at or before the start index,
                    ' is ignored and the pending start stays open for a later stop. For example,
                    ' IgnoreStart at 100 followed by IgnoreStop at 100 creates nothing.
                    If loSectionLeaveOut IsNot Nothing _
                    AndAlso liIndex > loSectionLeaveOut.StartIndex Then

                        If SourceFile.SectionKeys.Length = 0 Then

                            loSectionLeaveOut.Key = Guid.NewGuid().ToString("D")

                        Else

                            ' The key is taken at the position equal to the number of sections
                            ' already in the collection, so the section added while Count is 2
                            ' gets SectionKeys(2).
                            loSectionLeaveOut.Key = SourceFile.SectionKeys.GetValue(SourceFile.Sections.Count)

                        End If

                        loSectionLeaveOut.Type.SetValue(eSectionType.Ignore)
                        loSectionLeaveOut.StopIndex = liIndex
                        loSectionLeaveOut.StopLatitude = eventMarker.Latitude.GetValue()
                        loSectionLeaveOut.StopLongitude = eventMarker.Longitude.GetValue()

                        If SourceFile.SectionNames.Length > 0 Then

                            ' Names are indexed by liSectionIndex, which also counts full sections
                            ' even though those are always named "Full". For SectionStart/Stop,
                            ' LeadIn/LeadOut, SectionStart/Stop, names 0 and 2 are used and
                            ' name 1 is skipped.
                            loSectionLeaveOut.Name = SourceFile.SectionNames.GetValue(liSectionIndex)

                        Else

                            loSectionLeaveOut.Name = "Leave-out"

                        End If

                        SourceFile.Sections.Add(loSectionLeaveOut)
                        ' Clearing the slot makes a second IgnoreStop, with no new IgnoreStart
                        ' between, create nothing.
                        loSectionLeaveOut = Nothing

                        liSectionIndex += 1

                    End If

                Case eEventType.LeadIn
                    loSectionFull = New Section()
                    loSectionFull.StartIndex = liIndex
                    loSectionFull.StartLatitude = eventMarker.Latitude.GetValue()
                    loSectionFull.StartLongitude = eventMarker.Longitude.GetValue()

                Case eEventType.LeadOut

                    If loSectionFull IsNot Nothing _
                    AndAlso liIndex > loSectionFull.StartIndex Then

                        If SourceFile.SectionKeys.Length = 0 Then

                            loSectionFull.Key = Guid.NewGuid().ToString("D")

                        Else

                            loSectionFull.Key = SourceFile.SectionKeys.GetValue(SourceFile.Sections.Count)

                        End If

                        loSectionFull.Type.SetValue(eSectionType.Full)
                        loSectionFull.StopIndex = liIndex
                        loSectionFull.StopLatitude = eventMarker.Latitude.GetValue()
                        loSectionFull.StopLongitude = eventMarker.Longitude.GetValue()
                        loSectionFull.Name = "Full"

                        SourceFile.Sections.Add(loSectionFull)
                        loSectionFull = Nothing

                        liSectionIndex += 1

                    End If

                Case eEventType.SectionStart
                    loSection = New Section()
                    loSection.StartIndex = liIndex
                    loSection.StartLatitude = eventMarker.Latitude.GetValue()
                    loSection.StartLongitude = eventMarker.Longitude.GetValue()

                Case eEventType.SectionStop

                    If loSection IsNot Nothing _
                    AndAlso liIndex > loSection.StartIndex Then

                        If SourceFile.SectionKeys.Length = 0 Then

                            loSection.Key = Guid.NewGuid().ToString("D")

                        Else

                            loSection.Key = SourceFile.SectionKeys.GetValue(SourceFile.Sections.Count)

                        End If

                        loSection.Type.SetValue(eSectionType.Generic)
                        loSection.StopIndex = liIndex
                        loSection.StopLatitude = eventMarker.Latitude.GetValue()
                        loSection.StopLongitude = eventMarker.Longitude.GetValue()

                        If SourceFile.SectionNames.Length > 0 Then

                            loSection.Name = SourceFile.SectionNames.GetValue(liSectionIndex)

                        Else

                            loSection.Name = "Generic"

                        End If

                        SourceFile.Sections.Add(loSection)
                        loSection = Nothing

                        liSectionIndex += 1

                    End If

            End Select

        Next eventMarker

        ' make sure total section key is in there
        If SourceFile.Sections.TotalSectionKey.Length = 0 Then

            ' When the collection has no total section key, a Full section over every point is
            ' added with a fresh GUID key.
            loSectionFull = New Section()
            loSectionFull.StartIndex = 0
            loSectionFull.Key = Guid.NewGuid().ToString("D")
            loSectionFull.Type.SetValue(eSectionType.Full)
            ' A file with NumPoints 500 gives a section spanning indices 0 to 499.
            loSectionFull.StopIndex = SourceFile.NumPoints.GetValue() - 1
            loSectionFull.Name = "Full"
            SourceFile.Sections.Add(loSectionFull)

        End If

        SourceFile.Sections.Sort()

        ' update default section key (if necessary)
        If Not SourceFile.Sections.Contains(SourceFile.DefaultSectionKey.GetValue()) Then SourceFile.DefaultSectionKey _
          .SetValue(SourceFile.Sections.TotalSectionKey)

        ' the sections' keys and names should be left-over in the file at this point and can be removed from the file (they're not needed anymore)
        SourceFile.SectionKeys.Resize(0, False)
        ' Once both arrays are empty, a second ProcessFile on the same file gives its sections new
        ' GUID keys and default names.
        SourceFile.SectionNames.Resize(0, False)

        ' kill any remaining section event markers
        For index = SourceFile.EventMarkers.Count - 1 To 0 Step -1

            ' Walking backwards keeps RemoveAt from shifting unvisited indices. Only events, of
            ' type None as the readers give them or Generic as the editor adds them, survive.
            If SourceFile.EventMarkers(index).Type.GetValue() > eEventType.Generic Then

                ' A marker is dropped on its type alone, so a start that never found its stop is
                ' removed as well.
                SourceFile.EventMarkers.RemoveAt(index)

            End If

        Next index

    End Sub

    ''' <summary>
    ''' Keeps UTMZone and Hemisphere if together they name a known spatial reference. Otherwise it
    ''' tries, in order, the first route point, the first logged point, the start coordinate and the
    ''' stop coordinate. The first candidate that gives a known reference is written back, and later
    ''' candidates are skipped because loSrs is no longer Nothing. If none works, the file's values
    ''' stay as they were.
    ''' </summary>
    Private Shared Sub UpdateUtmProperties(ByVal aFile As DataFile)

        Dim liZone As Integer = aFile.UTMZone.GetValue()
        Dim loHemisphere As LORDATIX.GeoFramework.eHemisphere = aFile.Hemisphere
        Dim loSrs As LORDATIX.GeoFramework.SpatialReferenceSystem = LORDATIX.GeoFramework.KnownSpatialReferences.FromUTMZoneID(liZone, loHemisphere)

        If loSrs Is Nothing Then

            ' UtmZone and Hemisphere properties do not refer to known SRS and/or do not make sense

            If aFile.HasRoute Then

                ' try start coordinate
                liZone = LORDATIX.GeoFramework.GeoUtils.UTMZoneFromLongitude(aFile.RouteCoordinateX.GetValue(0))
                ' The zone comes from the longitude (X) and the hemisphere from the latitude (Y)
                ' of point 0 only.
                loHemisphere = LORDATIX.GeoFramework.GeoUtils.HemisphereFromLatitude(aFile.RouteCoordinateY.GetValue(0))
                loSrs = LORDATIX.GeoFramework.KnownSpatialReferences.FromUTMZoneID(liZone, loHemisphere)

                If loSrs IsNot Nothing Then

                    aFile.UTMZone.SetValue(liZone)
                    aFile.Hemisphere = loHemisphere

                End If

            End If

            ' Both logged arrays must be non-empty, because element 0 of each is read.
            If loSrs Is Nothing AndAlso aFile.LoggedCoordinateX.Length > 0 AndAlso aFile.LoggedCoordinateY.Length > 0 Then

                ' try logged coordinates

                ' try start coordinate
                liZone = LORDATIX.GeoFramework.GeoUtils.UTMZoneFromLongitude(aFile.LoggedCoordinateX.GetValue(0))
                loHemisphere = LORDATIX.GeoFramework.GeoUtils.HemisphereFromLatitude(aFile.LoggedCoordinateY.GetValue(0))
                loSrs = LORDATIX.GeoFramework.KnownSpatialReferences.FromUTMZoneID(liZone, loHemisphere)

                If loSrs IsNot Nothing Then

                    aFile.UTMZone.SetValue(liZone)
                    aFile.Hemisphere = loHemisphere

                End If

            End If

            If loSrs Is Nothing AndAlso aFile.HasValidStartCoordinate Then

                ' try start coordinate
                liZone = LORDATIX.GeoFramework.GeoUtils.UTMZoneFromLongitude(aFile.StartLongitude.GetValue())
                loHemisphere = LORDATIX.GeoFramework.GeoUtils.HemisphereFromLatitude(aFile.StartLatitude.GetValue())
                loSrs = LORDATIX.GeoFramework.KnownSpatialReferences.FromUTMZoneID(liZone, loHemisphere)

                If loSrs IsNot Nothing Then

                    aFile.UTMZone.SetValue(liZone)
                    aFile.Hemisphere = loHemisphere

                End If

            End If

            If loSrs Is Nothing AndAlso aFile.HasValidStopCoordinate Then

                ' try stop coordinate
                liZone = LORDATIX.GeoFramework.GeoUtils.UTMZoneFromLongitude(aFile.StopLongitude.GetValue())
                loHemisphere = LORDATIX.GeoFramework.GeoUtils.HemisphereFromLatitude(aFile.StopLatitude.GetValue())
                loSrs = LORDATIX.GeoFramework.KnownSpatialReferences.FromUTMZoneID(liZone, loHemisphere)

                If loSrs IsNot Nothing Then

                    aFile.UTMZone.SetValue(liZone)
                    aFile.Hemisphere = loHemisphere

                End If

            End If

        End If

    End Sub

#End Region

End Class
