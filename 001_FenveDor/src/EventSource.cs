namespace FenveDor
{
    /// <summary>
    /// SpeedLimit and Undefined sit apart from the sequential 0x00 to 0x0A range.
    /// </summary>
    public enum EventSource
    {
        None = 0x00,

        Manual = 0x01,

        PhotoTrigger = 0x02,

        ProgramedDistance = 0x03,

        ThirdPartyCommand = 0x04,

        PostStationGPS = 0x05,

        StartPassMarker = 0x06,

        EndPassMarker = 0x07,

        GpsMarker = 0x08,

        /// <summary>
        /// A GPS marker taken after its delay.
        /// </summary>
        GpsMarkerDelay = 0x09,

        /// <summary>
        /// Set by the automatic trigger.
        /// </summary>
        Auto = 0x0A,

        SpeedLimit = 0xA0,

        Undefined = 0xFF
    }
}
