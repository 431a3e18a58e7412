/*
 * Byte status codes for a device; each nonzero value is a distinct single bit, from 0x01 to 0x20.
 */
namespace Packets.Command
{
    public enum CommandStatusDevice : byte
    {
        NoErrors = 0,
        LaserAlarm = 0x01,
        SampleTriggerDetect = 0x02,
        AutoTriggerDetect = 0x04,
        AutoTriggerPresent = 0x08,
        AccelerometerAlarm = 0x10,
        TemperatureAlarm = 0x20,
    }
}
