/*
 * Byte type codes for network module packets. Some names share a value: NAK and
 * TimeDomainRawOptocator are both 0x15, and RtpNetModSpatial1 and SpatialDomainRTPg are both 0x19.
 * For a shared value, ToString may return either name, so compare values rather than names. The
 * PSM entries copy their values from PsmPacketType. Diagnostics 0x14 is the header byte that
 * DiagnosticsPacket.IsValid checks.
 */
namespace Packets.DigitalNetworkModules
{
    public enum DnmType : byte
    {
        ACK                         = 0x06,      

        NAK                         = 0x15,

        // network module packets
        SpatialDomainProfile        = 0x11,
        TimeDomainProfile           = 0x12,
        SpatialDomainPosition       = 0x21,
        Diagnostics                 = 0x14,
        TimeDomainRawLaser          = 0x13,
        TimeDomainRawAccel          = 0x23,
        TimeDomainRawOptocator      = 0x15,
        /// <summary>
        /// Takes the value of PsmPacketType.SurfaceTemperature (0x16), so changing that enum also
        /// changes this code.
        /// </summary>
        PSM_SurfaceTemperature      = (byte)PsmPacketType.SurfaceTemperature,
        TimeDomainRawAR550          = 0x25,
        PSM_AmbientTemperature      = (byte)PsmPacketType.AmbientTemperature,
        PSM_BatteryMonitorInformation = (byte)PsmPacketType.BatteryMonitorInformation,
        PSM_RollOver                = (byte)PsmPacketType.Rollover,

        ISM_Diagnostics                 = 0x24,
        ISM_DiagnosticsExtended          = 0x34,
        ISM_TimeDomainIMU1              = 0x18,
        ISM_TimeDomainIMU2              = 0x28,

        GPS_Network_Module              = 0x66, 
        ProGPS_DMI_Expanded             = 0x27,

        /// <summary>
        /// Same value as SpatialDomainRTPg, so a received 0x19 matches both names.
        /// </summary>
        RtpNetModSpatial1               = 0x19,
        RtpNetModTimeDomain2            = 0x29,
        TimeDomain1WireNetMod1          = 0x1A,

        SpatialDomainRTPi               = 0x17,
        SpatialDomainRTPg               = 0x19,

        SPAN_INSPVAS                    = 0x1B,
        SPAN_RAWIMUSX                   = 0x2B
    }
}
