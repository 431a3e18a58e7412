namespace FenveDor
{
    /// <summary>
    /// SpeedLimit and Undefined sit apart from the sequential 0x00 to 0x05 range.
    /// </summary>
    public enum EventSource
    {
        None = 0x00,

        Manual = 0x01,

        PhotoTrigger = 0x02,

        ProgramedDistance = 0x03,

        ThirdPartyCommand = 0x04,

        PostStationGPS = 0x05,

        SpeedLimit = 0xA0,

        Undefined = 0xFF
    }
}
