/*
 * Ushort event codes grouped in blocks: begin, end and ignore at 0x00 to 0x04, keys at 0xA0 to
 * 0xA6, timestamp and notes at 0xB0 to 0xB2, GPS/DMI at 0xD0 and 0xD1.
 */
namespace FenveDor
{
    /// <summary>
    /// Identifies event types.
    /// </summary>
    public enum EventType : ushort
    {
        Begin = 0x00,

        End = 0x01,

        Event = 0x02,

        IgnoreBegin = 0x03,

        IgnoreEnd = 0x04,

        // 0x05 - 0x9F reserved for special uses.

        KEY_Z = 0xA0,

        KEY_X = 0xA1,

        KEY_C = 0xA2,

        KEY_V = 0xA3,

        KEY_B = 0xA4,

        KEY_N = 0xA5,

        KEY_M = 0xA6,

        Timestamp = 0xB0,

        User_Note = 0xB1,

        Auto_Note = 0xB2,

        GPSDMI_Dropout = 0xD0,

        GPSDMI_Recovery = 0xD1,

        Station_Equation = 0xF0,

        None = 0xFF
    }
}
