Namespace Global.ZaldaTix.WinForms
''' <summary>
''' None is zero, so an unset value means no external map.
''' </summary>
Public Enum eExternalMap
    None = 0
    GoogleMaps
    Bing
    OSM
    GoogleEarth
End Enum

End Namespace
