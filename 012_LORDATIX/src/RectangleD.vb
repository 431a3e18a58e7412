' Holds four Double edges, laid out in memory in declared order: Top, Bottom, Right, Left.
Imports System.Runtime.InteropServices

<StructLayout(LayoutKind.Sequential)>
Public Structure RectangleD
  Public Top As Double
  Public Bottom As Double
  Public Right As Double
  Public Left As Double
End Structure
