' Static 2-D geometry helpers for polylines, given either as parallel X/Y arrays or as
' System.Windows.Point collections. Most routines rest on two primitives. LineLength measures a
' segment in Double but returns Single. ClosestPointOnSegment projects a point onto a segment and
' clamps the result to the segment's ends. ClosestSegmentToPoint runs that projection over every
' segment, CreateSubPath calls it twice to cut a path between two query points, and UpsamplePath
' combines PathLength, LineLength and CoordinateOnSegment to insert evenly spaced points.
' Distances that fall off a segment or path come back as points with NaN coordinates instead of
' throwing.
Imports System.Windows

Public NotInheritable Class Geometry

    Private Sub New()
        'static methods only
    End Sub

#Region "Public Methods"

#Region "CoordinateOnSegment"

    ''' <summary>
    ''' Returns the point lying afDistance along the straight segment from (afX1, afY1) toward
    ''' (afX2, afY2), by linear interpolation with the fraction distance / length. For segment
    ''' (0,0)-(10,0) and distance 4 the fraction is 0.4, so the result is (4,0). A distance past the
    ''' segment's end, or a segment no longer than afTolerance, yields a point whose coordinates are
    ''' both NaN.
    ''' </summary>
    Public Shared Function CoordinateOnSegment( _
        ByVal afX1 As Double, _
        ByVal afY1 As Double, _
        ByVal afX2 As Double, _
        ByVal afY2 As Double, _
        ByVal afDistance As Double, _
        ByVal afTolerance As Double _
    ) As Windows.Point

        Dim lfLineLength As Single
        Dim lfN As Double
        ' Assigning Nothing to this structure gives (0,0), and both coordinates are overwritten
        ' before it is returned.
        Dim loRet As Windows.Point = Nothing

        ' A zero distance returns the start point at once, without measuring, so even a degenerate
        ' segment answers this case.
        If afDistance = 0 Then

            Return New Windows.Point(afX1, afY1)

        Else

            lfLineLength = LineLength(afX1, afY1, afX2, afY2)
            ' Requiring the length to exceed afTolerance keeps the division below away from a zero
            ' or near-zero length; with afTolerance 0, only an exactly zero length is rejected.
            If lfLineLength > afTolerance AndAlso afDistance <= lfLineLength Then

                lfN = afDistance / lfLineLength
                loRet.X = afX1 * (1 - lfN) + afX2 * lfN
                loRet.Y = afY1 * (1 - lfN) + afY2 * lfN
                Return loRet

            Else

                Return New Windows.Point(Double.NaN, Double.NaN)

            End If

        End If

    End Function

#End Region

#Region "CoordinateOnPath"

    ''' <summary>
    ''' Walks the polyline vertex to vertex, subtracting each segment's length from the remaining
    ''' distance until the remainder fits inside a segment, then interpolates there. For vertices
    ''' (0,0),(3,0),(3,4) and distance 5, the first segment leaves 2, and the second gives fraction
    ''' 0.5, so the result is (3,2).
    ''' </summary>
    Public Shared Function CoordinateOnPath( _
        ByVal afX As Single(), _
        ByVal afY As Single(), _
        ByVal afDistance As Double, _
        ByVal afTolerance As Double _
    ) As System.Drawing.PointF

        ' Holds a Single because LineLength returns Single, so each segment length carries only
        ' single precision into the subtraction below.
        Dim lfLineLength As Single
        Dim lfDist As Double
        Dim lfN As Double
        Dim loRet As System.Drawing.PointF = Nothing

        If afDistance = 0 Then

            If afX.Length <> 0 AndAlso afY.Length <> 0 Then
                Return New System.Drawing.PointF(afX(0), afY(0))
            End If

        Else

            Dim liCount As Integer = afX.Length - 1
            lfDist = afDistance

            ' For a positive afDistance a zero-length segment never reaches the division, because
            ' the remainder entering it is positive and a remainder equal to the previous length
            ' is already caught by the <= test there.
            For liCtr As Integer = 1 To liCount

                lfLineLength = LineLength(afX(liCtr - 1), afY(liCtr - 1), afX(liCtr), afY(liCtr))
                If lfDist <= lfLineLength Then
                    lfN = lfDist / lfLineLength
                    loRet.X = afX(liCtr - 1) * (1 - lfN) + afX(liCtr) * lfN
                    loRet.Y = afY(liCtr - 1) * (1 - lfN) + afY(liCtr) * lfN
                    Return loRet
                Else
                    lfDist = lfDist - lfLineLength
                End If

            Next

            ' Running past the last vertex by no more than afTolerance snaps to that vertex. For
            ' vertices (0,0),(3,0),(3,4), distance 7.5 and tolerance 1, the remainder is 0.5, so
            ' (3,4) is returned; a larger overshoot returns NaN coordinates.
            If lfDist > afTolerance Then
                Return New System.Drawing.PointF(Single.NaN, Single.NaN)
            Else
                Return New System.Drawing.PointF(afX(liCount), afY(liCount))
            End If

        End If

    End Function

    ''' <summary>
    ''' Same walk as the Single overload, on Double arrays and returning a System.Windows.Point; the
    ''' arrays are read in parallel, so afY needs at least as many elements as afX.
    ''' </summary>
    Public Shared Function CoordinateOnPath( _
        ByVal afX As Double(), _
        ByVal afY As Double(), _
        ByVal afDistance As Double, _
        ByVal afTolerance As Double _
    ) As Windows.Point

        Dim lfLineLength As Single
        Dim lfDist As Double
        Dim lfN As Double
        Dim loRet As Windows.Point = Nothing

        If afDistance = 0 Then

            If afX.Length <> 0 AndAlso afY.Length <> 0 Then
                Return New Windows.Point(afX(0), afY(0))
            End If

        Else

            Dim liCount As Integer = afX.Length - 1
            lfDist = afDistance

            For liCtr As Integer = 1 To liCount

                lfLineLength = LineLength(afX(liCtr - 1), afY(liCtr - 1), afX(liCtr), afY(liCtr))
                If lfDist <= lfLineLength Then
                    lfN = lfDist / lfLineLength
                    loRet.X = afX(liCtr - 1) * (1 - lfN) + afX(liCtr) * lfN
                    loRet.Y = afY(liCtr - 1) * (1 - lfN) + afY(liCtr) * lfN
                    Return loRet
                Else
                    lfDist = lfDist - lfLineLength
                End If

            Next

            If lfDist > afTolerance Then
                Return New Windows.Point(Double.NaN, Double.NaN)
            Else
                Return New Windows.Point(afX(liCount), afY(liCount))
            End If

        End If

    End Function

    ''' <summary>
    ''' Same walk again, reading points by position from 0 to Count - 1, so the collection's order
    ''' is the path's order.
    ''' </summary>
    Public Shared Function CoordinateOnPath( _
        ByVal aoPath As System.Collections.Generic.ICollection(Of System.Windows.Point), _
        ByVal afDistance As Double, _
        ByVal afTolerance As Double _
    ) As System.Windows.Point

        Dim lfLineLength As Single
        Dim lfDist As Double
        Dim lfN As Double
        Dim loRet As Windows.Point = Nothing

        If afDistance = 0 Then

            If aoPath.Count <> 0 Then
                Return New Windows.Point(aoPath(0).X, aoPath(0).Y)
            End If

        Else

            lfDist = afDistance

            Dim liCount As Integer = aoPath.Count - 1
            For liCtr As Integer = 1 To liCount

                lfLineLength = LineLength(aoPath(liCtr - 1).X, aoPath(liCtr - 1).Y, aoPath(liCtr).X, aoPath(liCtr).Y)
                If lfDist <= lfLineLength Then
                    lfN = lfDist / lfLineLength
                    loRet.X = aoPath(liCtr - 1).X * (1 - lfN) + aoPath(liCtr).X * lfN
                    loRet.Y = aoPath(liCtr - 1).Y * (1 - lfN) + aoPath(liCtr).Y * lfN
                    Return loRet
                Else
                    lfDist = lfDist - lfLineLength
                End If

            Next

            If lfDist > afTolerance Then
                Return New Windows.Point(Double.NaN, Double.NaN)
            Else
                Return New Windows.Point(aoPath(liCount).X, aoPath(liCount).Y)
            End If

        End If

    End Function

#End Region

    ''' <summary>
    ''' Measures how far along the path the point lies: it finds the first segment onto which the
    ''' point projects perpendicularly and adds the projected length to the full lengths of all
    ''' earlier segments. If no segment accepts the projection, the whole path length is returned.
    ''' For path (0,0),(10,0),(10,10) and point (12,5), the first segment counts whole (10) and the
    ''' second adds half of its 10, giving 15.
    ''' </summary>
    Public Shared Function DistanceOnPath( _
        ByVal afPathX As Double(), _
        ByVal afPathY As Double(), _
        ByVal afPointX As Double, _
        ByVal afPointY As Double _
    ) As Single

        Dim loLineSegStart As Windows.Point
        Dim loLineSegEnd As Windows.Point
        Dim loLineSeg As Windows.Vector
        Dim lfA As Double
        Dim lfC As Double
        Dim lfB As Double
        Dim lfDistance As Double = Nothing
        Dim loPoint As Windows.Point = New Windows.Point(afPointX, afPointY)

        For liVertexNdx As Integer = 1 To afPathX.Length - 1

            loLineSegStart = New Windows.Point(afPathX(liVertexNdx - 1), afPathY(liVertexNdx - 1))
            loLineSegEnd = New Windows.Point(afPathX(liVertexNdx), afPathY(liVertexNdx))
            loLineSeg = Windows.Point.Subtract(loLineSegEnd, loLineSegStart)

            ' lfA is the dot product of start-to-point with the segment, and lfC is the squared
            ' segment length; the point projects inside the segment exactly when 0 <= lfA <= lfC.
            lfA = Windows.Vector.Multiply(Windows.Point.Subtract(loPoint, loLineSegStart), loLineSeg)
            lfC = Windows.Vector.Multiply(loLineSeg, loLineSeg)

            ' The first accepting segment wins and the loop exits, even if a later segment lies
            ' nearer the point; lfC > 0 keeps zero-length segments out of the division.
            If lfA >= 0 AndAlso lfC >= lfA AndAlso lfC > 0 Then
                lfB = lfA / lfC
                lfDistance += Windows.Vector.Multiply(lfB, loLineSeg).Length
                Exit For
            Else
                lfDistance += loLineSeg.Length
            End If

        Next

        Return CSng(lfDistance)

    End Function

#Region "ClosestSegmentToPoint"

    ''' <summary>
    ''' Find the segment in a path that is closest to the given point
    ''' </summary>
    Public Shared Function ClosestSegmentToPoint( _
        ByVal afPointX As Double, _
        ByVal afPointY As Double, _
        ByVal afSegmentX As Double(), _
        ByVal afSegmentY As Double(), _
        ByVal abWraparound As Boolean _
    ) As ClosestSegmentStats

        ' Tests each segment with ClosestPointOnSegment and keeps the one with the smallest
        ' distance; the strict < keeps the earliest segment on ties. For path (0,0),(10,0),(10,10)
        ' and point (4,3), the first segment gives distance 3 and the second 6, so StartIndex 0,
        ' StopIndex 1 and IntersectionDistanceFromStart 4 are returned.
        Dim liStop As Integer
        Dim lfMinDistance As Double = Double.MaxValue
        Dim loPoint As ClosestPointOnSegmentStats
        Dim loRet As ClosestSegmentStats = Nothing

        ' With wraparound, the last pass closes the path with a segment from the final vertex back
        ' to vertex 0, so StopIndex is 0 for that segment and StartIndex + 1 for every other.
        If abWraparound Then
            liStop = afSegmentX.Length - 1
        Else
            liStop = afSegmentX.Length - 2
        End If

        For liStart As Integer = 0 To liStop

            Dim liStop2 As Integer
            If abWraparound AndAlso liStart = liStop Then
                liStop2 = 0
            Else
                liStop2 = liStart + 1
            End If

            loPoint = Geometry.ClosestPointOnSegment(afPointX, afPointY, afSegmentX(liStart), afSegmentY(liStart), afSegmentX(liStop2), afSegmentY(liStop2))
            If loPoint.Distance < lfMinDistance Then
                lfMinDistance = loPoint.Distance
                loRet.ClosestPointStats = loPoint
                loRet.StartIndex = liStart
                loRet.StopIndex = liStop2
            End If

        Next

        ' Measured from the chosen segment's start vertex to the closest point, so it is a
        ' distance within that one segment, not along the whole path.
        loRet.IntersectionDistanceFromStart = LineLength(afSegmentX(loRet.StartIndex), afSegmentY(loRet.StartIndex), loRet.ClosestPointStats.Intersection.X, loRet.ClosestPointStats.Intersection.Y)
        Return loRet

    End Function

    ''' <summary>
    ''' Unlike ClosestSegmentToPoint, this does not clamp. A segment counts only when the point's
    ''' perpendicular foot falls strictly inside it (0 &lt; dot &lt; squared length), and among
    ''' those segments the nearest foot wins. It returns that segment's start index, or -1 when no
    ''' segment qualifies. For path (0,0),(10,0),(10,10), point (4,3) returns 0, and point (12,-2)
    ''' returns -1 because it lies past the first segment's end and behind the second's start.
    ''' </summary>
    Public Shared Function ClosestSegmentToPoint2( _
        ByVal aoTestPoint As Point, _
        ByVal afPathX As Double(), _
        ByVal afPathY As Double() _
    ) As Integer

        Dim llParamX As Integer = -1
        Dim llDist As Double = Double.MaxValue
        Dim loBoundPtA As Windows.Point
        Dim loCandidateVect As Windows.Vector
        Dim lfDirDotCandidateVect As Double
        Dim lfNormalization As Double
        Dim lfParamDist As Double

        For liPair As Integer = 0 To afPathX.Length - 2

            loBoundPtA = New Windows.Point(afPathX(liPair), afPathY(liPair))
            loCandidateVect = New Windows.Point(afPathX(liPair + 1), afPathY(liPair + 1)) - loBoundPtA
            lfDirDotCandidateVect = Windows.Vector.Multiply(aoTestPoint - loBoundPtA, loCandidateVect)
            lfNormalization = Windows.Vector.Multiply(loCandidateVect, loCandidateVect)
            If lfDirDotCandidateVect > 0.0 AndAlso lfNormalization > lfDirDotCandidateVect Then

                ' The foot is start + (dot / squared length) * segment; its distance to the test
                ' point decides between qualifying segments.
                lfParamDist = (loBoundPtA + ((lfDirDotCandidateVect / lfNormalization) * loCandidateVect) - aoTestPoint).Length
                If lfParamDist < llDist Then

                    llDist = lfParamDist
                    llParamX = liPair
                End If
            End If
        Next

        Return llParamX

    End Function

    ''' <summary>
    ''' Find the segment in a path that is closest to the given point
    ''' </summary>
    Public Shared Function ClosestSegmentToPoint( _
        ByVal afPointX As Double, _
        ByVal afPointY As Double, _
        ByVal aoPath As System.Collections.Generic.ICollection(Of System.Windows.Point), _
        ByVal abWraparound As Boolean _
    ) As ClosestSegmentStats

        ' Same search as the array overload, reading vertices from the collection by position.
        Dim liStop As Integer
        Dim lfMinDistance As Double = Double.MaxValue
        Dim loPoint As ClosestPointOnSegmentStats
        Dim loRet As ClosestSegmentStats = Nothing

        If abWraparound Then
            liStop = aoPath.Count - 1
        Else
            liStop = aoPath.Count - 2
        End If

        For liStart As Integer = 0 To liStop

            Dim liStop2 As Integer
            If abWraparound AndAlso liStart = liStop Then
                liStop2 = 0
            Else
                liStop2 = liStart + 1
            End If

            loPoint = ClosestPointOnSegment(afPointX, afPointY, aoPath(liStart).X, aoPath(liStart).Y, aoPath(liStop2).X, aoPath(liStop2).Y)
            If loPoint.Distance < lfMinDistance Then
                lfMinDistance = loPoint.Distance
                loRet.ClosestPointStats = loPoint
                loRet.StartIndex = liStart
                loRet.StopIndex = liStop2
            End If

        Next

        loRet.IntersectionDistanceFromStart = LineLength(aoPath(loRet.StartIndex).X, aoPath(loRet.StartIndex).Y, loRet.ClosestPointStats.Intersection.X, loRet.ClosestPointStats.Intersection.Y)
        Return loRet

    End Function

#End Region

#Region "ClosestPointOnSegment"

    ''' <summary>
    ''' Projects the point onto the segment and clamps. A dot product at or below 0 means the point
    ''' lies behind the start, one at or above the squared length means it lies past the end, and
    ''' otherwise the foot sits at fraction lfA / lfC. For segment (0,0)-(10,0), point (4,3) gives
    ''' lfA 40, lfC 100, foot (4,0) and distance 3. Point (-2,1) gives lfA -20, so the start is
    ''' returned with a distance of the square root of 5.
    ''' </summary>
    Public Shared Function ClosestPointOnSegment( _
        ByVal afPointX As Double, _
        ByVal afPointY As Double, _
        ByVal afSegmentStartX As Double, _
        ByVal afSegmentStartY As Double, _
        ByVal afSegmentStopX As Double, _
        ByVal afSegmentStopY As Double _
    ) As ClosestPointOnSegmentStats

        'helpful URL:
        'http://www.codeproject.com/KB/recipes/point_line_distance.aspx

        Dim lfA As Double
        Dim lfC As Double
        Dim lfB As Double
        Dim loPoint As Windows.Point = New Windows.Point(afPointX, afPointY)
        Dim loLineSegStart As New Windows.Point(afSegmentStartX, afSegmentStartY)
        Dim loLineSegEnd As New Windows.Point(afSegmentStopX, afSegmentStopY)
        Dim loLineSeg As Windows.Vector = loLineSegEnd - loLineSegStart
        Dim loPoint2LineSegStart As Windows.Vector = loPoint - loLineSegStart

        lfA = Windows.Vector.Multiply(loPoint2LineSegStart, loLineSeg)
        ' A zero-length segment makes lfA 0, so it is handled here and never reaches the division
        ' by lfC.
        If lfA <= 0 Then
            Dim loRet As New ClosestPointOnSegmentStats
            loRet.Intersection = loLineSegStart
            loRet.Distance = loPoint2LineSegStart.Length
            Return loRet
        End If

        lfC = Windows.Vector.Multiply(loLineSeg, loLineSeg)
        If lfC <= lfA Then
            Dim loRet As New ClosestPointOnSegmentStats
            loRet.Intersection = loLineSegEnd
            loRet.Distance = (loPoint - loLineSegEnd).Length
            Return loRet
        End If

        lfB = lfA / lfC
        Dim loRet2 As New ClosestPointOnSegmentStats
        loRet2.Intersection = loLineSegStart + (lfB * loLineSeg)
        loRet2.Distance = (loPoint - loRet2.Intersection).Length
        Return loRet2

    End Function

#End Region

#Region "LineLength"

#Region "Single"

    ''' <summary>
    ''' Computes the Euclidean distance in Double and narrows it to Single, so callers get about
    ''' seven significant digits.
    ''' </summary>
    Public Shared Function LineLength(ByVal afX0 As Single, ByVal afY0 As Single, ByVal afX1 As Single, ByVal afY1 As Single) As Single

        'c^2 = A^2 + B^2

        Dim lfB As Double = afX1 - afX0
        Dim lfA As Double = afY1 - afY0

        Return Convert.ToSingle(System.Math.Sqrt(lfB * lfB + lfA * lfA))

    End Function

#End Region

#Region "Double"

    ''' <summary>
    ''' Same as the Single overload; the result is still narrowed to Single.
    ''' </summary>
    Public Shared Function LineLength(ByVal afX0 As Double, ByVal afY0 As Double, ByVal afX1 As Double, ByVal afY1 As Double) As Single

        'c^2 = A^2 + B^2

        Dim lfB As Double = afX1 - afX0
        Dim lfA As Double = afY1 - afY0

        Return Convert.ToSingle(System.Math.Sqrt(lfB * lfB + lfA * lfA))

    End Function

#End Region

#End Region

#Region "PathLength"

    ''' <summary>
    ''' Sums the Euclidean lengths of consecutive segments in full Double precision, unlike
    ''' LineLength; fewer than two vertices give 0.
    ''' </summary>
    Public Shared Function PathLength( _
        ByVal afPathX As Double(), _
        ByVal afPathY As Double() _
    ) As Double

        Dim llRet As Double = 0
        Dim lfB As Double
        Dim lfA As Double

        If afPathX.Length > 1 Then

            For liCtr As Integer = 0 To afPathX.Length - 2

                lfB = afPathX(liCtr + 1) - afPathX(liCtr)
                lfA = afPathY(liCtr + 1) - afPathY(liCtr)
                llRet += System.Math.Sqrt(lfB * lfB + lfA * lfA)

            Next

        Else

            'do nothing, llRet is initialized to zero

        End If

        Return llRet

    End Function

    Public Shared Function PathLength(ByVal aoPath As Windows.Point()) As Double

        Dim llRet As Double = 0
        Dim lfB As Double
        Dim lfA As Double

        If aoPath.Length > 1 Then

            For liCtr As Integer = 0 To aoPath.Length - 2

                lfB = aoPath(liCtr + 1).X - aoPath(liCtr).X
                lfA = aoPath(liCtr + 1).Y - aoPath(liCtr).Y
                llRet += System.Math.Sqrt(lfB * lfB + lfA * lfA)

            Next

        Else

            'do nothing, llRet is initialized to zero

        End If

        Return llRet

    End Function

    ''' <summary>
    ''' Sums only the segments between vertex aiStartIndex and vertex aiStopIndex. For indices 1 and
    ''' 3 these are segments 1-2 and 2-3; a stop index not above the start index gives 0.
    ''' </summary>
    Public Shared Function PathLength( _
        ByVal aoPath As Windows.Point(), _
        ByVal aiStartIndex As Integer, _
        ByVal aiStopIndex As Integer _
    ) As Double

        Dim llRet As Double = 0
        Dim lfB As Double
        Dim lfA As Double

        If aoPath.Length > 1 Then

            For liCtr As Integer = aiStartIndex + 1 To aiStopIndex

                lfB = aoPath(liCtr).X - aoPath(liCtr - 1).X
                lfA = aoPath(liCtr).Y - aoPath(liCtr - 1).Y
                llRet += System.Math.Sqrt(lfB * lfB + lfA * lfA)

            Next

        Else

            'do nothing, llRet is initialized to zero

        End If

        Return llRet

    End Function

#End Region

#Region "CreatePerpendicularSegments"

    ''' <summary>
    ''' Returns two points, one on each side of the line through aoPoint2 and aoPoint1, each
    ''' afDistance from aoPoint1 along the perpendicular. For aoPoint1 (0,0), aoPoint2 (-10,0) and
    ''' distance 2, the unit direction is (1,0) and the results are (0,-2) and (0,2).
    ''' </summary>
    Public Shared Function CreatePerpendicularSegments(ByVal aoPoint1 As Windows.Point, ByVal aoPoint2 As Windows.Point, ByVal afDistance As Double) As Windows.Point()

        Dim loRet(1) As Windows.Point
        Dim lfB As Double
        Dim lfA As Double
        Dim lfC As Double
        Dim lfY As Double
        Dim lfX As Double

        'return two points perpendicular to the given segment
        'and centered on the given point. Each point is 
        'afDistance from aoPoint1

        'first make a unit vector in the direction of the path
        lfB = aoPoint1.X - aoPoint2.X
        lfA = aoPoint1.Y - aoPoint2.Y
        lfC = System.Math.Sqrt(lfB * lfB + lfA * lfA)
        ' lfY takes the X component and lfX the Y component of the unit direction; this swap, with
        ' the signs below, turns the direction by a right angle. Coincident input points make lfC
        ' 0, and every coordinate becomes NaN.
        lfY = lfB / lfC
        lfX = lfA / lfC

        'then compute one end of the line
        lfB = afDistance * lfY
        lfA = afDistance * lfX
        loRet(0).X = aoPoint1.X + lfA
        loRet(0).Y = aoPoint1.Y - lfB

        'and then the other
        loRet(1).X = aoPoint1.X - lfA
        loRet(1).Y = aoPoint1.Y + lfB

        Return loRet

    End Function

#End Region

#Region "CreateLineEndPoints"

    ''' <summary>
    ''' Builds a line of length afLength centred on the given point and running along (sin h, -cos
    ''' h), with afHeading in radians as System.Math.Cos and Sin expect. For centre (0,0), heading 0
    ''' and length 4 the ends are (0,2) and (0,-2); for heading pi/2 they are (-2,0) and (2,0).
    ''' </summary>
    Public Shared Function CreateLineEndPoints(ByVal afCenterX As Double, ByVal afCenterY As Double, ByVal afHeading As Double, ByVal afLength As Double) As System.Windows.Point()

        Dim loRet(1) As System.Windows.Point
        Dim lfSinHdng As Double
        Dim lfCosHdng As Double
        Dim lfDistance As Double

        lfCosHdng = System.Math.Cos(afHeading)
        lfSinHdng = System.Math.Sin(afHeading)

        lfDistance = -afLength / 2
        loRet(0) = New System.Windows.Point( _
            CDbl(afCenterX + lfDistance * lfSinHdng), _
            CDbl(afCenterY - lfDistance * lfCosHdng))

        lfDistance = afLength / 2
        loRet(1) = New System.Windows.Point( _
            CDbl(afCenterX + lfDistance * lfSinHdng), _
            CDbl(afCenterY - lfDistance * lfCosHdng))

        Return loRet

    End Function

#End Region

#Region "CreateSubPath"

    Public Shared Function CreateSubPath( _
        ByVal afPathX As Single(), _
        ByVal afPathY As Single(), _
        ByVal afStartX As Single, _
        ByVal afStartY As Single, _
        ByVal afStopX As Single, _
        ByVal afStopY As Single _
    ) As System.Windows.Point()

        Dim loPath As New System.Collections.Generic.List(Of System.Windows.Point)
        Geometry.CreateSubPath(afPathX, afPathY, afStartX, afStartY, afStopX, afStopY, loPath)
        Return loPath.ToArray

    End Function

    ''' <summary>
    ''' Create a path that lies on the given path and starts and stops
    ''' at the points that are closest to the given start and stop points.
    ''' Joins to make a full path.
    ''' </summary>
    Private Shared Sub CreateSubPath( _
        ByVal afPathX As Single(), _
        ByVal afPathY As Single(), _
        ByVal afStartX As Single, _
        ByVal afStartY As Single, _
        ByVal afStopX As Single, _
        ByVal afStopY As Single, _
        ByVal aoPath As System.Collections.Generic.ICollection(Of Windows.Point) _
    )

        ' Widens the Single coordinates into Double copies so the Double overload does the work;
        ' afPathY must have at least as many elements as afPathX.
        Dim lfPathX As Double() = New Double(afPathX.Length - 1) {}
        Dim lfPathY As Double() = New Double(afPathY.Length - 1) {}

        For liNdx As Integer = 0 To afPathX.Length - 1
            lfPathX(liNdx) = afPathX(liNdx)
            lfPathY(liNdx) = afPathY(liNdx)
        Next

        Geometry.CreateSubPath( _
            lfPathX, _
            lfPathY, _
            afStartX, _
            afStartY, _
            afStopX, _
            afStopY, _
            aoPath _
        )

    End Sub

    Public Shared Function CreateSubPath( _
        ByVal afPathX As Double(), _
        ByVal afPathY As Double(), _
        ByVal afStartX As Double, _
        ByVal afStartY As Double, _
        ByVal afStopX As Double, _
        ByVal afStopY As Double _
    ) As System.Windows.Point()

        Dim loPath As New System.Collections.Generic.List(Of System.Windows.Point)
        Geometry.CreateSubPath(afPathX, afPathY, afStartX, afStartY, afStopX, afStopY, loPath)
        Return loPath.ToArray

    End Function

    ''' <summary>
    ''' Cuts the path between the points nearest the start and stop queries, appending to aoPath. It
    ''' adds the start's foot, then the original vertices from the end of the start segment through
    ''' the beginning of the stop segment, then the stop's foot. For path
    ''' (0,0),(10,0),(10,10),(0,10), start (4,-1) and stop (11,6), this gives (4,0), (10,0), (10,6).
    ''' </summary>
    Private Shared Sub CreateSubPath( _
        ByVal afPathX As Double(), _
        ByVal afPathY As Double(), _
        ByVal afStartX As Double, _
        ByVal afStartY As Double, _
        ByVal afStopX As Double, _
        ByVal afStopY As Double, _
        ByVal aoPath As System.Collections.Generic.ICollection(Of Windows.Point) _
    )

        Dim loStartSegStats As ClosestSegmentStats = Geometry.ClosestSegmentToPoint(afStartX, afStartY, afPathX, afPathY, True)

        ' With wraparound, a StopIndex of 0 marks the closing segment; replacing it with
        ' StartIndex makes the vertex copy begin at the last vertex instead of vertex 0.
        If loStartSegStats.StopIndex = 0 Then
            loStartSegStats.StopIndex = loStartSegStats.StartIndex
        End If

        Dim loStopSegStats As ClosestSegmentStats = Geometry.ClosestSegmentToPoint(afStopX, afStopY, afPathX, afPathY, True)
        If loStopSegStats.StopIndex = 0 Then
            loStopSegStats.StopIndex = loStopSegStats.StartIndex
        End If

        aoPath.Add(loStartSegStats.ClosestPointStats.Intersection)

        ' The loop counts upward, so when the stop segment starts before the start segment ends,
        ' no original vertices are copied.
        For liCtr As Integer = loStartSegStats.StopIndex To loStopSegStats.StartIndex
            aoPath.Add(New System.Windows.Point(afPathX(liCtr), afPathY(liCtr)))
        Next

        ' Skips the stop foot when it equals the last point added, as happens when it lands
        ' exactly on a copied vertex or on the start foot.
        If aoPath.Last.X <> loStopSegStats.ClosestPointStats.Intersection.X OrElse aoPath.Last.Y <> loStopSegStats.ClosestPointStats.Intersection.Y Then
            aoPath.Add(loStopSegStats.ClosestPointStats.Intersection)
        End If

    End Sub

#End Region

#Region "UpsamplePath"

    ''' <summary>
    ''' Given the x and y coordinates of a path, return x and y coordinates
    ''' that upsample the path such that each segment is no longer than the 
    ''' given length.
    ''' </summary>
    Public Shared Function UpsamplePath(ByVal afX As Double(), ByVal afY As Double(), ByVal afSegmentLength As Double) As Tuple(Of Double(), Double())

        ' A path no longer than one step is returned with the very same arrays, not copies.
        Dim lfLineLen As Double = Geometry.PathLength(afX, afY)
        If lfLineLen <= afSegmentLength Then
            Return New Tuple(Of Double(), Double())(afX, afY)
        End If

        'compute the number of points needed across this segment
        Dim liNeeded As Integer = Convert.ToInt32(System.Math.Floor(afSegmentLength / lfLineLen))

        Dim loXPoints As Generic.List(Of Double) = New Generic.List(Of Double)(afX.Length + liNeeded)
        Dim loYPoints As Generic.List(Of Double) = New Generic.List(Of Double)(afY.Length + liNeeded)

        ' Each segment contributes its start vertex, then points at 1, 2, 3... steps along it
        ' while the step distance stays strictly below the segment's length; the final vertex is
        ' appended once after the loop. For a single segment (0,0)-(10,0) and step 4, this gives
        ' (0,0), (4,0), (8,0) and then (10,0), so pieces of 4, 4 and 2.
        For liNdx As Integer = 0 To afX.Length - 2

            loXPoints.Add(afX(liNdx))
            loYPoints.Add(afY(liNdx))

            Dim lfLength As Double = Geometry.LineLength(afX(liNdx), afY(liNdx), afX(liNdx + 1), afY(liNdx + 1))

            Dim liCounter As Integer = 1
            Dim lfPathLen As Double

            Do
                lfPathLen = liCounter * afSegmentLength

                ' The strict > keeps points off the segment's end vertex, which the next segment
                ' or the final append adds instead; a zero-length segment adds only its start
                ' vertex.
                If lfLength > lfPathLen Then

                    ' With a positive step, tolerance 0 is enough, because lfLength > lfPathLen >
                    ' 0 already rules out a degenerate segment.
                    Dim loPoint As Windows.Point = Geometry.CoordinateOnSegment( _
                        afX(liNdx), _
                        afY(liNdx), _
                        afX(liNdx + 1), _
                        afY(liNdx + 1), _
                        lfPathLen, _
                        0 _
                    )

                    ' A point failing IsValid ends the inner loop for this segment only; the outer
                    ' loop goes on to the next segment.
                    If loPoint.IsValid Then
                        loXPoints.Add(loPoint.X)
                        loYPoints.Add(loPoint.Y)
                        liCounter += 1
                    Else
                        Exit Do
                    End If

                Else

                    Exit Do

                End If

            Loop

        Next

        loXPoints.Add(afX.Last)
        loYPoints.Add(afY.Last)

        Return New Tuple(Of Double(), Double())(loXPoints.ToArray, loYPoints.ToArray)

    End Function

#End Region

#End Region

End Class
