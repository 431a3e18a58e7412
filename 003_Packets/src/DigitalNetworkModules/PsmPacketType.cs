namespace Packets.DigitalNetworkModules
{
    /// <summary>
    /// All four values end in 6, and the high nibble tells them apart. DnmType reuses these
    /// numbers.
    /// </summary>
    public enum PsmPacketType
    {
        SurfaceTemperature          = 0x16,
        AmbientTemperature          = 0x26,
        BatteryMonitorInformation   = 0x36,
        Rollover                    = 0x46,
        /// <summary>
        /// Dew point; the code is taken as the next in the series, no sample file shows it.
        /// </summary>
        Dew                         = 0x56
    }
}
