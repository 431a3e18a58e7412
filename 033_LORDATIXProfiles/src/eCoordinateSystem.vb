''' <summary>
''' Coordinate systems with fixed values; 2 and 4 have no member.
''' </summary>
Public Enum eCoordinateSystem
  None = 0
  UTM = 1
  WGS84 = 3
  SphericalMercator = 5
End Enum
