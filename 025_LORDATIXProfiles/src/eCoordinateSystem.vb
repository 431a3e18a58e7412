Imports LORDATIX.Common

Public Enum eCoordinateSystem
    ''' <summary>
    ''' Numbers skip 2 and 4, so members cannot be renumbered sequentially.
    ''' </summary>
    None = 0
    UTM = 1
    WGS84 = 3
    SphericalMercator = 5 'Used in Google Maps
End Enum
