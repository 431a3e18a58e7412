' Provides shared helpers that work on a data file's sections: cutting a section into fixed-length
' segments that also break wherever the leave-out status changes, building each segment's route
' polyline from the file's route coordinates, and turning a per-sample grinding status array into
' grouped grinding locations. Segment routes come from projecting the file route from GRS80 into
' the file's UTM zone, locating the segment ends by distance along that path with FindCoordinate,
' cutting out the sub-path between them and projecting it back to GRS80. ApplyLeaveOutsToGrinding
' can clear statuses inside leave-outs before CreateGrindingLocations groups the remaining runs.
' GUID creation and embedded-resource loading are also offered.
Imports LORDATIX
Imports LORDATIX.Common
Imports LORDATIX.Geometry
Imports LORDATIX.Profiles
Imports LORDATIX.GeoFramework
Imports LORDATIX.Units
Imports ZaldaTix.Common.Analyses.Grinding

Public NotInheritable Class Globals

#Region " Variables "

    Public Const csKeyJoiner As Char = "|"c

#End Region

#Region " Constructor "

    ''' <summary>
    ''' The private constructor keeps the class from being instantiated, since every member is
    ''' Shared.
    ''' </summary>
    Private Sub New()
    End Sub

#End Region

#Region " Functions "

    ''' <summary>
    ''' The "D" format gives 32 hex digits in hyphen-separated groups, 36 characters, with no
    ''' braces.
    ''' </summary>
    Public Shared Function CreateGUID() As String
        Return Guid.NewGuid.ToString("D")
    End Function

    ''' <summary>
    ''' The name is appended to the "ZaldaTix.Common." prefix and must match exactly.
    ''' GetManifestResourceStream returns Nothing rather than throwing when no resource matches.
    ''' </summary>
    Friend Shared Function LoadResource(ByVal asName As String) As System.IO.Stream
        Return GetType(Globals).Assembly.GetManifestResourceStream("ZaldaTix.Common." & asName)
    End Function

#Region " Segment Creation "

    ''' <summary>
    ''' Builds the per-sample leave-out status array for the section and passes it on. With
    ''' abExcludeLeaveOuts off, the array is a fresh Integer array of the section's Length, so every
    ''' entry is 0 and no segment is flagged as a leave-out. With it on, MarkLeaveOutsForAnalysis
    ''' supplies the statuses for the section's start-to-stop range.
    ''' </summary>
    Friend Shared Sub CreateSegments(ByVal aoFile As DataFile, ByVal asSectionKey As String, ByVal afSegmentLength As Single,
                                     ByVal abExcludeLeaveOuts As Boolean, ByVal aoSegmentStats As ICollection(Of SegmentStats))

        Dim aiLeaveOutStatus() As Integer

        If abExcludeLeaveOuts Then
            aiLeaveOutStatus = MarkLeaveOutsForAnalysis(aoFile, aoFile.Sections(asSectionKey).StartIndex, aoFile.Sections(asSectionKey).StopIndex, 0.0F)
        Else
            ReDim aiLeaveOutStatus(aoFile.Sections(asSectionKey).Length - 1)
        End If

        CreateSegments(aoFile, asSectionKey, afSegmentLength, aiLeaveOutStatus, aoSegmentStats)
    End Sub

    ''' <summary>
    ''' Walks the section from StartIndex and appends one SegmentStats per pass until a segment ends
    ''' at the section's StopIndex. Each segment ends at whichever comes first: the index reached by
    ''' adding afSegmentLength to the start distance, the section end, or the first index whose
    ''' leave-out status differs from the status at the segment start. Example for a section
    ''' starting at index 0: statuses 0,0,0,1,1,0 with a computed stop of 5 give a segment 0–3, then
    ''' a leave-out segment 3–5.
    ''' </summary>
    Friend Shared Sub CreateSegments(ByVal aoFile As DataFile, ByVal asSectionKey As String, ByVal afSegmentLength As Single,
                                     ByVal aiLeaveOutStatus As IReadOnlyCollection(Of Integer), ByVal aoSegmentStats As ICollection(Of SegmentStats))

        Dim iLeaveOutStatus As Integer
        Dim iCurrentIndex As Integer
        Dim iNewStartIndex As Integer
        Dim iNewStopIndex As Integer

        Dim dfileDist As Double
        Dim fInterval As Single
        Dim dDistance As Double
        Dim aSegmentStat As SegmentStats

        Dim oSection As Section

        ' The collection is cleared first, so afterwards it holds only this section's segments.
        aoSegmentStats.Clear()

        oSection = aoFile.Sections(asSectionKey)
        ' dfileDist is the distance at file index 0, so subtracting it below turns a distance into
        ' an absolute file index rather than one relative to the section.
        dfileDist = aoFile.Distance.GetValue(0, eUnit.Meters)
        fInterval = aoFile.SampleInterval.GetValue(eUnit.Meters)

        iNewStartIndex = oSection.StartIndex
        Do
            iCurrentIndex = iNewStartIndex

            dDistance = aoFile.Distance.GetValue(iCurrentIndex, eUnit.Meters)
            ' The status array is indexed relative to the section start, so it needs an entry for
            ' every index from StartIndex to StopIndex.
            iLeaveOutStatus = aiLeaveOutStatus(iCurrentIndex - oSection.StartIndex)

            aSegmentStat = New SegmentStats
            aSegmentStat.StartIndex.SetValue(iCurrentIndex)

            ' Find the last point in the segment
            If iLeaveOutStatus = 0 Then
                ' The length is added in meters, matching the distances read above. Example:
                ' origin 0 m, interval 0.5 m, and a segment starting at 100 m with a length
                ' of 100 m give Round(200 / 0.5) = 400.
                iNewStopIndex = CInt(Math.Round((dDistance + afSegmentLength - dfileDist) / fInterval))
                ' Clamping keeps the last normal segment from running past the section end, which
                ' is also what lets the loop condition be met.
                iNewStopIndex = Math.Min(iNewStopIndex, oSection.StopIndex)
            Else
                ' A segment that begins inside a leave-out is flagged and allowed to run to the
                ' section end; the status scan that follows cuts it where the leave-out ends.
                aSegmentStat.LeaveOut = True
                iNewStopIndex = oSection.StopIndex
            End If

            ' Find the first point of the next segment.
            For iNewStartIndex = iCurrentIndex To iNewStopIndex
                ' Keep looking for a different status (switch).
                If aiLeaveOutStatus(iNewStartIndex - oSection.StartIndex) <> iLeaveOutStatus Then
                    ' Found the index where the status swtiches.
                    Exit For
                End If
            Next

            ' Check if new start index is valid.
            If iNewStartIndex > iNewStopIndex Then
                ' If we did not find a switch
                ' set the new start index to the stop index
                ' because we are at the end.
                iNewStartIndex = iNewStopIndex
            End If

            ' At this point iNewStartIndex is either the first index with a different status or
            ' the computed stop. The segment's StopIndex therefore equals the next segment's
            ' StartIndex, so adjacent segments share their boundary index.
            aSegmentStat.StopIndex.SetValue(iNewStartIndex)
            aoSegmentStats.Add(aSegmentStat)

        Loop While iNewStartIndex <> oSection.StopIndex

    End Sub

#End Region

#Region " Segment Route Creation "

    ''' <summary>
    ''' Builds route polylines for many segments while projecting the file route to UTM only once.
    ''' Nothing happens when the route has fewer than two points, the X and Y counts differ, the UTM
    ''' zone yields no spatial reference, or the projection fails.
    ''' </summary>
    Friend Shared Sub CreateSegmentRoutes(ByVal aoFile As DataFile, ByVal aoSegments As IEnumerable(Of Segment))

        Dim oSRS As SpatialReferenceSystem
        Dim adX() As Double
        Dim adY() As Double
        Dim oResult As ArrayResult
        Dim oCS As ArrayCoordinateSequenceDouble
        Dim dTotalStart As Double

        oSRS = KnownSpatialReferences.FromUTMZoneID(aoFile.UTMZone.GetValue, aoFile.Hemisphere)

        If aoFile.RouteCoordinateX.Length >= 2 AndAlso aoFile.RouteCoordinateX.Length = aoFile.RouteCoordinateY.Length AndAlso oSRS IsNot Nothing Then
            ' Convert the X and Y Coordinates to UTM
            adX = aoFile.RouteCoordinateX.GetValues
            adY = aoFile.RouteCoordinateY.GetValues

            ' The route coordinates are treated as GRS80 and projected into the file's UTM zone so
            ' positions can be found by distance along the path; the result carries that spatial
            ' reference for the projection back.
            oResult = Projection.ArrayConversion(adX, adY, KnownSpatialReferences.GRS80, oSRS)
            ' Only a Failed result stops the work; any other result goes on to build routes.
            If oResult.Result <> eConversionResult.Failed Then

                ' create the coordinate sequence
                oCS = New ArrayCoordinateSequenceDouble(oResult.X, oResult.Y)

                ' determine the distance where this file stat at zero.
                dTotalStart = aoFile.Sections.TotalSection.StartIndex * aoFile.SampleInterval.GetValue(eUnit.Feet) - aoFile.DistanceOffset.GetValue(eUnit.Feet)

                ' create the routes
                For Each oSegment As Segment In aoSegments
                    ' dTotalStart shifts sample distances onto the route's distance axis: the
                    ' total section's start index times the sample interval, less the distance
                    ' offset, all in feet. Example: start index 200, interval 0.5 ft and offset 40
                    ' ft give 200 × 0.5 − 40 = 60 ft, so a sample at 10 ft maps to 70 ft along the
                    ' route.
                    Dim dDist1 As Double = dTotalStart + aoFile.Distance.GetValue(oSegment.StartIndex.GetValue, eUnit.Feet)
                    Dim oPoint1 As PointD = FindCoordinate(oCS, dDist1)
                    Dim dDist2 As Double = dTotalStart + aoFile.Distance.GetValue(oSegment.StopIndex.GetValue, eUnit.Feet)
                    Dim oPoint2 As PointD = FindCoordinate(oCS, dDist2)

                    CreateSegmentRoute(oSegment, oPoint1, oPoint2, oResult)
                Next
            End If

        End If

    End Sub

    ''' <summary>
    ''' Single-segment counterpart of CreateSegmentRoutes, with the same checks and the same
    ''' distance mapping. It projects the whole file route on every call, which the collection
    ''' overload avoids repeating when there are many segments.
    ''' </summary>
    Public Shared Sub CreateSegmentRoute(ByVal aoFile As DataFile, ByVal aoSegment As Segment)

        Dim oSRS As SpatialReferenceSystem
        Dim adX() As Double
        Dim adY() As Double
        Dim oUtmResults As ArrayResult
        Dim oCS As ArrayCoordinateSequenceDouble
        Dim dTotalStart As Double
        Dim dDist1 As Double
        Dim oPoint1 As PointD
        Dim dDist2 As Double
        Dim oPoint2 As PointD

        oSRS = KnownSpatialReferences.FromUTMZoneID(aoFile.UTMZone.GetValue, aoFile.Hemisphere)

        If aoFile.RouteCoordinateX.Length >= 2 AndAlso aoFile.RouteCoordinateX.Length = aoFile.RouteCoordinateY.Length AndAlso oSRS IsNot Nothing Then
            ' Convert the X and Y Coordinates to UTM
            adX = aoFile.RouteCoordinateX.GetValues
            adY = aoFile.RouteCoordinateY.GetValues

            oUtmResults = Projection.ArrayConversion(adX, adY, KnownSpatialReferences.GRS80, oSRS)
            If oUtmResults.Result <> eConversionResult.Failed Then

            ' create the coordinate sequence
            oCS = New ArrayCoordinateSequenceDouble(oUtmResults.X, oUtmResults.Y)

            ' determine the distance where this file stat at zero.
            dTotalStart = aoFile.Sections.TotalSection.StartIndex * aoFile.SampleInterval.GetValue(eUnit.Feet) - aoFile.DistanceOffset.GetValue(eUnit.Feet)

            dDist1 = dTotalStart + aoFile.Distance.GetValue(aoSegment.StartIndex.GetValue, eUnit.Feet)
            oPoint1 = FindCoordinate(oCS, dDist1)
            dDist2 = dTotalStart + aoFile.Distance.GetValue(aoSegment.StopIndex.GetValue, eUnit.Feet)
            oPoint2 = FindCoordinate(oCS, dDist2)

            CreateSegmentRoute(aoSegment, oPoint1, oPoint2, oUtmResults)
            End If
        End If

    End Sub

    ''' <summary>
    ''' Cuts the part of the UTM route between the two located points with
    ''' GeometryUtils.CreateSubPath, copies it into plain X and Y arrays, and projects them from the
    ''' route's UTM reference back to GRS80. Points are appended to aSegment.Route, and nothing here
    ''' clears it first. They are added only when the back-projection reports Success; any other
    ''' result leaves the route unchanged.
    ''' </summary>
    Public Shared Sub CreateSegmentRoute(ByVal aSegment As Segment, ByVal aStartCoordinate As PointD, ByVal aStopCoordinate As PointD, ByVal aFileRouteUtm As ArrayResult)

        Dim aoPointCollection() As PointD
        Dim adX() As Double
        Dim adY() As Double
        Dim oRoutes As ArrayResult
        Dim lIndex As Integer

        aoPointCollection = GeometryUtils.CreateSubPath(aFileRouteUtm.X, aFileRouteUtm.Y,
                                                        aStartCoordinate.X, aStartCoordinate.Y,
                                                        aStopCoordinate.X, aStopCoordinate.Y, False)

        ReDim adX(aoPointCollection.Length - 1)
        ReDim adY(aoPointCollection.Length - 1)

        For lIndex = 0 To aoPointCollection.Length - 1
            adX(lIndex) = aoPointCollection(lIndex).X
            adY(lIndex) = aoPointCollection(lIndex).Y
        Next

        oRoutes = Projection.ArrayConversion(adX, adY, aFileRouteUtm.SpatialReference, KnownSpatialReferences.GRS80)
        If oRoutes.Result = eConversionResult.Success Then
            For lIndex = 0 To oRoutes.Length - 1
                aSegment.Route.Add(New PointD(oRoutes.X(lIndex), oRoutes.Y(lIndex)))
            Next
        End If

    End Sub

#End Region

    ''' <summary>
    ''' Returns the point at aDistance along the path. A negative distance gives the first vertex
    ''' without calling CoordinateOnPath. A NaN in either coordinate of the result, which the code
    ''' treats as lying beyond the end, gives the last vertex instead.
    ''' </summary>
    Public Shared Function FindCoordinate(ByVal aCoordinates As ArrayCoordinateSequenceDouble, ByVal aDistance As Double) As PointD

        If aDistance < 0 Then
            FindCoordinate = New PointD(aCoordinates.GetX(0), aCoordinates.GetY(0))
        Else
            FindCoordinate = GeometryUtils.CoordinateOnPath(aCoordinates, aDistance, 0).Point
        End If

        ' If the distance is past the end of the evaluation,
        ' then use the last point.
        If Double.IsNaN(FindCoordinate.X) OrElse Double.IsNaN(FindCoordinate.Y) Then
            Dim lLastPointIndex As Integer = aCoordinates.Length - 1
            FindCoordinate = New PointD(aCoordinates.GetX(lLastPointIndex), aCoordinates.GetY(lLastPointIndex))
        End If

    End Function

#Region " Grinding "

    ''' <summary>
    ''' Clears the grinding status in place wherever the leave-out array from
    ''' MarkLeaveOutsForAnalysis holds 1; any other value leaves the entry alone. The loop runs over
    ''' the leave-out array's length, so aiGrindingStatus must be at least that long and share its
    ''' indexing.
    ''' </summary>
    Friend Shared Sub ApplyLeaveOutsToGrinding(ByVal aiGrindingStatus() As eGrindStatus,
                                               ByVal aoExpansion As ExpandedSelection,
                                               ByVal afSegmentLength As Single)

        Dim iLeaveOut As Integer
        Dim iIndex As Integer
        Dim iLeaveOutStatus() As Integer

        ' Mark the leave out segments.
        iLeaveOutStatus = MarkLeaveOutsForAnalysis(aoExpansion, afSegmentLength)

        ' For each index
        For iIndex = 0 To iLeaveOutStatus.Length - 1

            ' Look for the beginning of the leave-out.
            iLeaveOut = iLeaveOutStatus(iIndex)

            If iLeaveOut = 1 AndAlso
                    aiGrindingStatus(iIndex) <> eGrindStatus.None Then

                ' Remove the location.
                aiGrindingStatus(iIndex) = eGrindStatus.None
            End If
        Next

    End Sub

    ''' <summary>
    ''' Groups each run of consecutive non-None statuses into one GrindingLocation and appends it to
    ''' the collection without clearing it; aIndexOffset is added to turn array positions into
    ''' stored indices. Example: statuses None, A, A, None, OverLimit (A being any non-None value)
    ''' with offset 100 give locations 101–102 and 104–104, the second with a deep grinding warning.
    ''' </summary>
    Friend Shared Sub CreateGrindingLocations(ByVal aGrindingStatus() As eGrindStatus,
                                              ByVal aIndexOffset As Integer,
                                              ByVal aoGrindingLocations As GrindingLocationCollection)

        Dim iIndex As Integer
        Dim iStartIndex As Integer
        Dim iStopIndex As Integer
        Dim bInGroup As Boolean
        Dim aoGrindingLocation As GrindingLocation

        For iIndex = 0 To aGrindingStatus.Length - 1
            If aGrindingStatus(iIndex) = eGrindStatus.None Then

                ' The grinding status has no location at the index
                If bInGroup Then

                    ' Close the existing group.
                    aoGrindingLocation = CreateGrindingLocation(aGrindingStatus, aIndexOffset, iStartIndex, iStopIndex)
                    aoGrindingLocations.Add(aoGrindingLocation)

                    ' Set that we have now found the end of the existing grouping.
                    bInGroup = False
                End If

            Else
                ' The grinding status has a location at the index
                If bInGroup Then

                    ' That group is continuing.
                    iStopIndex = iIndex

                Else
                    ' Start a new group.
                    iStartIndex = iIndex
                    iStopIndex = iIndex

                    ' Set that we are now in a grouping.
                    bInGroup = True
                End If
            End If
        Next

        ' Close the trailing group
        If bInGroup Then
            ' A run that reaches the last element has no following None to close it, so it is
            ' closed here.
            aoGrindingLocation = CreateGrindingLocation(aGrindingStatus, aIndexOffset, iStartIndex, iStopIndex)
            aoGrindingLocations.Add(aoGrindingLocation)
        End If

    End Sub

    ''' <summary>
    ''' Builds an enabled, forward-direction location for the inclusive range, and sets the deep
    ''' grinding warning when any entry from aStartIndex to aStopIndex is OverLimit.
    ''' </summary>
    Private Shared Function CreateGrindingLocation(ByVal aGrindingStatus() As eGrindStatus,
                                                   ByVal aIndexOffset As Integer,
                                                   ByVal aStartIndex As Integer,
                                                   ByVal aStopIndex As Integer) _
                                                        As GrindingLocation

        Dim oGrindingLocation As New GrindingLocation

        oGrindingLocation.Enabled.SetValue(True)
        oGrindingLocation.StartIndex.SetValue(aIndexOffset + aStartIndex)
        oGrindingLocation.StopIndex.SetValue(aIndexOffset + aStopIndex)
        oGrindingLocation.Direction.SetValue(eGrindingDirection.Forward)

        ' The count is stop minus start plus one, so the search includes aStopIndex; a one-sample
        ' run searches exactly one element.
        If Array.IndexOf(aGrindingStatus, eGrindStatus.OverLimit, aStartIndex, aStopIndex - aStartIndex + 1) <> -1 Then
            oGrindingLocation.DeepGrindingWarning.SetValue(True)
        End If

        Return oGrindingLocation

    End Function
#End Region

#End Region

End Class
