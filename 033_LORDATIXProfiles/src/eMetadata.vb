''' <summary>
''' Defines numeric identifiers for profile metadata items, and through the Metadata class turns
''' some of them into display names. Every member has an explicit hexadecimal value. The values fall
''' into a &amp;H1xx block, a &amp;H2xx block and a &amp;H3xx block, and some values in between are
''' left unassigned. Metadata is a static helper: callers pass an eMetadata to GetName and get back
''' either a resource string or an empty string when the item has no display name.
''' </summary>
Public Enum eMetadata
    ''' <summary>
    ''' None is the zero value, so a default eMetadata variable equals None, which GetName maps to
    ''' an empty string.
    ''' </summary>
    None = 0

    ''' <summary>
    ''' Values are set explicitly rather than by position, so inserting or reordering members does
    ''' not shift existing numbers. A new member needs its own value that does not collide with any
    ''' below.
    ''' </summary>
    SectionTitle = &H102
    ProfilingInstrumentID = &H103
    VehicleID = &H104
    DateDataCollected = &H105
    TimeDataCollected = &H106
    ProfilerOperatorName = &H107
    VehicleSpeed = &H108
    OriginalFile = &H109
    ProfilerVersionMajor = &H10A
    ProfilerVersionMinor = &H10B
    NumberSectionRoutes = &H10C
    UTMGridNumber = &H10D
    UTMNorthSouth = &H10E

    AgencyName = &H10F
    AgencyNumber = &H110
    CountyName = &H111
    CountyNumber = &H112
    NearbyCity = &H113
    LegacyDefaultSectionKey = &H114
    LegacyOriginalFileKey = &H115

    ''' <summary>
    ''' The values jump from &amp;H115 to &amp;H119 here, and &amp;H116 to &amp;H118 belong to no
    ''' member.
    ''' </summary>
    Roadway = &H119
    LaneID = &H11A
    BeginStation = &H11B
    BeginRefMarker = &H11C
    PavementSurface = &H11D
    Direction = &H11E
    EndStation = &H11F
    EndRefMarker = &H120

    ''' <summary>
    ''' &amp;H121 and &amp;H122 are skipped, so AmbientTemp follows EndRefMarker at &amp;H123.
    ''' </summary>
    AmbientTemp = &H123
    SurfaceTemp = &H124
    ClimaticConditions = &H125
    DataHistory = &H126
    DateLastModified = &H127
    TimeLastModified = &H128
    DateImported = &H129
    TimeImported = &H12A

    RunNumber = &H12B
    ProfilerType = &H12C
    CountryName = &H12D
    StateProvinceName = &H12E
    WindSpeed = &H12F
    WindDirection = &H130
    ThumbnailImage = &H131
    StartMilepost = &H132
    StopMilepost = &H133
    ProfilerDirection = &H134
    FileKey = &H135
    ProfileKeys = &H136
    SectionKeys = &H137
    SectionNames = &H138
    Comments = &H139
    DefaultSectionKey = &H13A
    OriginalFileKey = &H13B

    CoordinateSystem = &H13C
    UTMZone = &H13D
    StartLongitude = &H13E
    StartLatitude = &H13F
    StartElevation = &H140
    StopLongitude = &H141
    StopLatitude = &H142
    StopElevation = &H143
    Hemisphere = &H144
    RouteImage = &H145

    ''' <summary>
    ''' A second block starts at &amp;H200. No member from here to the end of the enum has a case in
    ''' GetName.
    ''' </summary>
    NumLongChannels = &H200
    NumTransverseChannels = &H201
    NumLongPoints = &H202
    NumTransversePoints = &H203
    SampleInterval = &H204
    DistanceBetweenTransversePoints = &H205
    LongSensorSpacing = &H206
    TransverseSensorSpacing = &H207
    LongSensorNames = &H208
    TransverseSensorNames = &H209
    LongDataStorageFormat = &H20A
    ChannelType = &H20B
    ''' <summary>
    ''' &amp;H20C is unassigned, so DistanceOffset follows ChannelType at &amp;H20D.
    ''' </summary>
    DistanceOffset = &H20D
    ProfileStartIndex = &H20E
    ProfileStopIndex = &H20F
    EventMarkerIndex = &H210
    EventMarkerText = &H211
    EventMarkerType = &H212
    ''' <summary>
    ''' &amp;H213 is skipped between EventMarkerType and EventMarkerLongitude.
    ''' </summary>
    EventMarkerLongitude = &H214
    EventMarkerLatitude = &H215
    EventMarkerAltitude = &H216

    LoggedCoordinateX = &H217
    LoggedCoordinateY = &H218
    LoggedCoordinateDistance = &H21A
    RouteCoordinateX = &H21B
    RouteCoordinateY = &H21C
    LoggedCoordinateElevationLowPrecision = &H21D
    RouteCoordinateElevationLowPrecision = &H21E

    ''' <summary>
    ''' The HighPrecision members are separate identifiers from their plain counterparts. For
    ''' example, StartLongitude is &amp;H13E while StartLongitudeHighPrecision is &amp;H21F, so code
    ''' that matches one does not match the other.
    ''' </summary>
    StartLongitudeHighPrecision = &H21F
    StartLatitudeHighPrecision = &H220
    StopLongitudeHighPrecision = &H221
    StopLatitudeHighPrecision = &H222
    EventMarkerLongitudeHighPrecision = &H223
    EventMarkerLatitudeHighPrecision = &H224
    EventMarkerAltitudeHighPrecision = &H225
    LoggedCoordinateLongitudeHighPrecision = &H226
    LoggedCoordinateLatitudeHighPrecision = &H227
    LoggedCoordinateDistanceHighPrecision = &H228
    RouteCoordinateLongitudeHighPrecision = &H229
    RouteCoordinateLatitudeHighPrecision = &H22A
    LoggedCoordinateElevationHighPrecision = &H22B
    RouteCoordinateElevationHighPrecision = &H22C
    LongitudinalSpeed = &H22D
    LongitudinalSpeedLocation = &H22E
    JointProfileIndex = &H22F
    JointLocationIndex = &H230
    JointType = &H231

    ''' <summary>
    ''' A third block at &amp;H300 holds the members named for units.
    ''' </summary>
    LongUnit = &H300
    ElevationUnit = &H301
    SpeedUnit = &H302
    TempUnit = &H303
    SensorSpacingUnit = &H304
End Enum

''' <summary>
''' Has only shared members, and its private constructor stops callers from creating instances, so
''' it is used as Metadata.GetName.
''' </summary>
Public NotInheritable Class Metadata

#Region "Constructors"
    Private Sub New()
        MyBase.New()
    End Sub
#End Region

#Region "Methods: Public"
    ''' <summary>
    ''' Looks up the display name by matching the identifier against a fixed list of cases, each
    ''' returning its Resources.Strings entry. Every listed case lies in the &amp;H1xx block.
    ''' </summary>
    Overloads Shared Function GetName(ByVal aiID As eMetadata) As String
        Select Case aiID
            Case eMetadata.Comments
                Return Resources.Strings.Comments
            Case eMetadata.AgencyName
                Return Resources.Strings.AgencyName
            Case eMetadata.AgencyNumber
                Return Resources.Strings.AgencyNumber
            Case eMetadata.AmbientTemp
                Return Resources.Strings.AmbientTemp
            Case eMetadata.BeginStation
                Return Resources.Strings.BeginStation
            Case eMetadata.ClimaticConditions
                Return Resources.Strings.ClimaticConditions
            Case eMetadata.CountryName
                Return Resources.Strings.CountryName
            Case eMetadata.CountyName
                Return Resources.Strings.CountyName
            Case eMetadata.CountyNumber
                Return Resources.Strings.CountyNumber
            Case eMetadata.DateDataCollected
                Return Resources.Strings.DataDataCollected
            Case eMetadata.DateImported
                Return Resources.Strings.DateImported
            Case eMetadata.DateLastModified
                Return Resources.Strings.DateLastModified
            Case eMetadata.Direction
                Return Resources.Strings.Direction
            Case eMetadata.EndStation
                Return Resources.Strings.EndStation
            Case eMetadata.LaneID
                Return Resources.Strings.LaneID
            Case eMetadata.NearbyCity
                Return Resources.Strings.NearbyCity
            Case eMetadata.OriginalFile
                Return Resources.Strings.OriginalFile
            Case eMetadata.PavementSurface
                Return Resources.Strings.PavementSurface
            Case eMetadata.ProfilerOperatorName
                Return Resources.Strings.ProfilerOperatorName
            Case eMetadata.ProfilerType
                Return Resources.Strings.ProfilerType
            Case eMetadata.ProfilingInstrumentID
                Return Resources.Strings.ProfilingInstrumentID
            Case eMetadata.Roadway
                Return Resources.Strings.Roadway
            Case eMetadata.RunNumber
                Return Resources.Strings.RunNumber
            Case eMetadata.SectionTitle
                Return Resources.Strings.SectionTitle
            Case eMetadata.StateProvinceName
                Return Resources.Strings.StateProvinceName
            Case eMetadata.SurfaceTemp
                Return Resources.Strings.SurfaceTemp
            Case eMetadata.TimeDataCollected
                Return Resources.Strings.TimeDataCollected
            Case eMetadata.TimeImported
                Return Resources.Strings.TimeImported
            Case eMetadata.TimeLastModified
                Return Resources.Strings.TimeLastModified
            Case eMetadata.VehicleID
                Return Resources.Strings.VehicleID
            Case eMetadata.VehicleSpeed
                Return Resources.Strings.VehicleSpeed
            Case eMetadata.WindDirection
                Return Resources.Strings.WindDirection
            Case eMetadata.WindSpeed
                Return Resources.Strings.WindSpeed
            ' Any identifier without a case, such as None, FileKey or SampleInterval, returns an
            ' empty string rather than failing, so callers should treat an empty result as no
            ' display name.
            Case Else
                Return ""
        End Select
    End Function
#End Region

End Class
