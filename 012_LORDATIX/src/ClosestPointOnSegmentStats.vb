''' <summary>
''' Pairs a Double distance with a WPF Point as two public fields; a new value starts with both
''' zeroed.
''' </summary>
Public Structure ClosestPointOnSegmentStats
  Public Distance As Double
  Public Intersection As System.Windows.Point

End Structure
