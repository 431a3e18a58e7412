namespace FenveDor
{
    /// <summary>
    /// Same codes as EventSource 0x00 to 0x09, except that 0 means Undefined here.
    /// </summary>
    public enum TriggerSource
    {
        Undefined = 0x00,

        Manual = 0x01,

        PhotoTrigger = 0x02,

        ProgramedDistance = 0x03,

        ThirdPartyCommand = 0x04,

        PostStationGPS = 0x05,

        StartPassMarker = 0x06,

        EndPassMarker = 0x07,

        GpsMarker = 0x08,

        GpsMarkerDelay = 0x09
    }
}
