/*
 * Wraps one event byte and exposes bits 0 to 6 as named flags; bit 7 is never read.
 */
namespace Packets.DigitalNetworkModules
{
    public class Events
    {
        public byte ByteValue { get; private set; }
        /// <summary>
        /// The default of 0 leaves every flag false.
        /// </summary>
        public Events(byte b = 0)
        {
            ByteValue = b;
        }

        /// <summary>
        /// Tests only bit 3 and ignores the other flags. For example, 0x03 has two flags set but
        /// still gives NoEvents true.
        /// </summary>
        public bool NoEvents { get { return !LaserAlarm; } }
        public bool AutoTriggerPresent      { get { return (ByteValue & (1 << 0)) != 0; } }
        public bool AutoTriggerEvent        { get { return (ByteValue & (1 << 1)) != 0; } }
        public bool DistanceEncoder         { get { return (ByteValue & (1 << 2)) != 0; } }
        public bool LaserAlarm              { get { return (ByteValue & (1 << 3)) != 0; } }
        public bool AccelerometerAlarm      { get { return (ByteValue & (1 << 4)) != 0; } }
        public bool TemperatureAlarm        { get { return (ByteValue & (1 << 5)) != 0; } }
        public bool EncoderDirection        { get { return (ByteValue & (1 << 6)) != 0; } }
    }
}
