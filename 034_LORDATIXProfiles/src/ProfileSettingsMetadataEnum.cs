/*
 * Numeric codes for profile metadata keys, plus small enums that classify profiler, section and
 * surface. eMetadata sorts its codes into hex bands: 0x1xx for general run and location details,
 * 0x2xx for channel, index, event and coordinate data, and 0x3xx for unit keys. All four enums map
 * 0 to a no-value member (None or Undefined), which is what an unset field of these types holds by
 * default.
 */
namespace LORDATIX.Profiles
{
    /// <summary>
    /// Every member carries an explicit code, so adding or reordering members leaves existing codes
    /// unchanged. A new key needs a number not already taken, because two names on one value cannot
    /// be told apart by value.
    /// </summary>
    public enum eMetadata
    {
        //general metadata
        None = 0,
        /// <summary>
        /// Codes in this band are not contiguous: 0x101, 0x10A through 0x10E, 0x114 through 0x118,
        /// 0x121 and 0x122 have no member, so casting one of those numbers gives an unnamed value.
        /// </summary>
        SectionTitle = 0x102,
        ProfilingInstrumentID = 0x103,
        VehicleID = 0x104,
        DateDataCollected = 0x105,
        TimeDataCollected = 0x106,
        ProfilerOperatorName = 0x107,
        VehicleSpeed = 0x108,
        OriginalFile = 0x109,      // Dos file path
        AgencyName = 0x10f,
        AgencyNumber = 0x110,
        CountyName = 0x111,
        CountyNumber = 0x112,
        NearbyCity = 0x113,
        Roadway = 0x119,
        LaneID = 0x11a,
        BeginStation = 0x11b,
        BeginRefMarker = 0x11c,
        PavementSurface = 0x11d,
        Direction = 0x11e,
        EndStation = 0x11f,
        EndRefMarker = 0x120,
        AmbientTemp = 0x123,
        SurfaceTemp = 0x124,
        ClimaticConditions = 0x125,
        DataHistory = 0x126,
        DateLastModified = 0x127,
        TimeLastModified = 0x128,
        DateImported = 0x129,
        TimeImported = 0x12A,
        RunNumber = 0x12B,
        ProfilerType = 0x12C,
        CountryName = 0x12D,
        StateProvinceName = 0x12E,
        WindSpeed = 0x12F,
        WindDirection = 0x130,
        ThumbnailImage = 0x131,
        StartMilepost = 0x132,
        StopMilepost = 0x133,
        ProfilerDirection = 0x134,
        FileKey = 0X135,
        ProfileKeys = 0X136,
        SectionKeys = 0x137,
        SectionNames = 0x138,
        Comments = 0x139,
        DefaultSectionKey = 0x13A,
        OriginalFileKey = 0X13B,

        /// <summary>
        /// The HighPrecision counterparts of the start and stop longitude and latitude keys are
        /// separate keys at 0x21F to 0x222, so the two forms never share a code.
        /// </summary>
        CoordinateSystem = 0x13C,
        UTMZone = 0x13D,
        StartLongitude = 0x13E,
        StartLatitude = 0x13F,
        StartElevation = 0x140,
        StopLongitude = 0x141,
        StopLatitude = 0x142,
        StopElevation = 0x143,
        Hemisphere = 0x144,
        RouteImage = 0x145,

        // virtual profiling metadata 
        NumLongChannels = 0x200,
        NumTransverseChannels = 0x201,
        NumLongPoints = 0x202,
        NumTransversePoints = 0x203,
        SampleInterval = 0x204,
        DistanceBetweenTransversePoints = 0x205,		// transverse spacing for a transverse channel, longitudinal spacing for a longitudinal channel
        LongSensorSpacing = 0x206,
        TransverseSensorSpacing = 0x207,
        LongSensorNames = 0x208,                // comma delimited list of sensor names
        TransverseSensorNames = 0x209,          // comma delimited list of sensor names
        LongDataStorageFormat = 0x20A,
        ChannelType = 0x20B,
        DistanceOffset = 0x20D,
        ProfileStartIndex = 0x20E,
        ProfileStopIndex = 0x20F,
        EventMarkerIndex = 0x210,
        EventMarkerText = 0x211,
        EventMarkerType = 0x212,
        EventMarkerLongitude = 0x214,
        EventMarkerLatitude = 0x215,
        EventMarkerAltitude = 0x216,
        LoggedCoordinateX = 0x217,
        LoggedCoordinateY = 0x218,
        LoggedCoordinateDistance = 0x21A,
        RouteCoordinateX = 0x21B,
        RouteCoordinateY = 0x21C,
        LoggedCoordinateElevationLowPrecision = 0x21D,
        RouteCoordinateElevationLowPrecision = 0x21E,
        StartLongitudeHighPrecision = 0x21f,
        StartLatitudeHighPrecision = 0x220,
        StopLongitudeHighPrecision = 0x221,
        StopLatitudeHighPrecision = 0x222,
        EventMarkerLongitudeHighPrecision = 0x223,
        EventMarkerLatitudeHighPrecision = 0x224,
        EventMarkerAltitudeHighPrecision = 0x225,
        LoggedCoordinateLongitudeHighPrecision = 0x226,
        LoggedCoordinateLatitudeHighPrecision = 0x227,
        LoggedCoordinateDistanceHighPrecision = 0x228,
        RouteCoordinateLongitudeHighPrecision = 0x229,
        RouteCoordinateLatitudeHighPrecision = 0x22A,
        LoggedCoordinateElevationHighPrecision = 0x22B,
        RouteCoordinateElevationHighPrecision = 0x22C,
        LongitudinalSpeed = 0x22D,
        LongitudinalSpeedLocation = 0x22E,
        JointProfileIndex = 0x22F,
        JointLocationIndex = 0x230,
        JointType = 0x231,

        // Following are NOT standard metadata:
        // These are used with profile objects created on the fly with no data files or database entries associated with them

        // units
        LongUnit = 0x300,
        ElevationUnit = 0x301,
        SpeedUnit = 0x302,
        TempUnit = 0x303,
        SensorSpacingUnit = 0x304,
        // End of Custom tokens
    }

    public enum eProfilerType
    {
        /// <summary>
        /// Undefined at 0 is also the value of a profiler type that was never assigned.
        /// </summary>
        Undefined = 0,
        HighSpeed = 1,
        LightWeight = 2,
        Manual = 3,
        RealTime = 4,
    };

    public enum eSectionType
    {
        Undefined = 0,
        /// <summary>
        /// No member has the value 1, so a stored or cast 1 remains an unnamed eSectionType and
        /// Enum.IsDefined returns false for it.
        /// </summary>
        Generic = 2,
        Full = 3,
        Ignore = 4
    };

    public enum eSurfaceType
    {
        /// <summary>
        /// A surface field starts as Undefined until one of the three surfaces is set.
        /// </summary>
        Undefined = 0,
        Concrete = 1,
        Asphalt = 2,
        Unpaved = 3,
    }
}
