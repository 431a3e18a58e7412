/*
 * Type codes for the sixteen-byte packet family. Members of each group share the low four bits: 1
 * for profile, 3 for status, 4 for GPS, 5 for 32-bit profiles, 6 for network module GPS and 7 for
 * ProGPS DMI. The high four bits number the variants within a group.
 */
namespace Packets.SixteenByte
{
    public enum PacketNumberType
    {
        Standard_Profile = 0x11,
        System_Status_1 = 0x13,
        GPS_1 = 0x14,
        GPS_2 = 0x24,
        Expanded_GPS_1 = 0x34,
        Expanded_GPS_2 = 0x44,
        Expanded_GPS_3 = 0x54,
        Standard32Bit_Profile_1_2 = 0x15,
        Standard32Bit_Profile_3_4 = 0x25,
        Standard32Bit_Profile_ODS1_16Bit = 0x35,
        Standard32Bit_Profile_ODS2_16Bit = 0x45,
        Standard32Bit_Profile_ODS3_16Bit = 0x55,
        Standard32Bit_Profile_ODS4_16Bit = 0x65,
        /// <summary>
        /// Skips 0x75 and 0x85 in the 0x_5 group.
        /// </summary>
        Standard32Bit_RTP = 0x95,
        GPS_NetworkModule_1 = 0x16,
        GPS_NetworkModule_2 = 0x26,
        GPS_NetworkModule_3 = 0x36,
        GPS_NetworkModule_4 = 0x46,
        GPS_NetworkModule_5 = 0x56,
        ProGPS_DMI = 0x17
    }
}
