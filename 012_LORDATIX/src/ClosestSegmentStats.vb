''' <summary>
''' Describes the closest Segments
''' </summary>
Public Structure ClosestSegmentStats
  Implements IComparable(Of ClosestSegmentStats)

  Public StartIndex As Integer
  Public StopIndex As Integer

  Public IntersectionDistanceFromStart As Double
  Public ClosestPointStats As ClosestPointOnSegmentStats

  ''' <summary>
  ''' Sorts by StartIndex ascending, then by IntersectionDistanceFromStart, so entries on the same
  ''' segment run along it from its start; a NaN distance difference fails both tests and counts as
  ''' equal.
  ''' </summary>
  Public Function CompareTo(ByVal other As ClosestSegmentStats) As Integer Implements IComparable(Of ClosestSegmentStats).CompareTo
    If Me.StartIndex = other.StartIndex Then
      Dim fDeltaDistance As Double = Me.IntersectionDistanceFromStart - other.IntersectionDistanceFromStart
      If fDeltaDistance < 0 Then
        Return -1
      ElseIf fDeltaDistance > 0 Then
        Return 1
      Else
        Return 0
      End If
    Else
      ' Returns the raw index difference rather than -1 or 1, e.g. start 3 against start 5 yields
      ' -2.
      Return Me.StartIndex - other.StartIndex
    End If
  End Function 'CompareTo
End Structure 'ClosestSegmentStats
