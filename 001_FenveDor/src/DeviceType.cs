namespace FenveDor
{
    /// <summary>
    /// A byte-sized code. The values are not in declaration order; for example, Optocator180 is
    /// 0x08 while AR700 is 0x06.
    /// </summary>
    public enum DeviceType : byte
    {
        Undefined = 0x00,

        SLS5200 = 0x01,

        TriODS = 0x02,

        RoLine1K = 0x03,

        RoLine3K = 0x04,

        Optocator125 = 0x05,

        Optocator180 = 0x08,

        AR700 = 0x06,

        RoadMap = 0x07,

        ProfileSystemMonitor = 0x09,

        Gocator2342 = 0x0A,

        AR550 = 0x0B,

        ImagingSystemMonitor = 0x0C,

        AR900 = 0x0D,

        SPAN_IMU = 0x0E,

        GroundPenetrationRadar = 0x0F,

        PROFILER_GENERAL = 0x10,

        /// <summary>
        /// Set by the program for imported data with no device record.
        /// </summary>
        SystemDefined = 0x11
    }
}
