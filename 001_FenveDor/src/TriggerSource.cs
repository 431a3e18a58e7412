namespace FenveDor
{
    /// <summary>
    /// Same codes as EventSource 0x00 to 0x05, except that 0 means Undefined here.
    /// </summary>
    public enum TriggerSource
    {
        Undefined = 0x00,

        Manual = 0x01,

        PhotoTrigger = 0x02,

        ProgramedDistance = 0x03,

        ThirdPartyCommand = 0x04,

        PostStationGPS = 0x05
    }
}
