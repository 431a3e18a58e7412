' Classifies imported columns as profile channels, event markers or coordinates, numbered from
' one.
Imports LORDATIX.Common

Public Enum eImportColumnType
    NotAProfile = 1
    UnknownLocation = 2
    Left = 3
    Center = 4
    Right = 5
    EventMarker = 6
    Latitude = 7
    Longitude = 8
End Enum
