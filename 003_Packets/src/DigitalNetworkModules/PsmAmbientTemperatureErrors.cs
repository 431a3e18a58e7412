/*
 * Wraps the error byte of an ambient temperature packet as eight named flags, one bit each, with
 * bit 0 the least significant.
 */
using System.Collections;

namespace Packets.DigitalNetworkModules
{
    public class PsmAmbientTemperatureErrors
    {
        private byte _buffer;
        private BitArray _map = new BitArray(8);

        public PsmAmbientTemperatureErrors(byte map)
        {
            _buffer = map;
            // A flag byte of 0x21 sets index 0 and index 5.
            _map = new BitArray(new byte[] { map });
        }

        /// <summary>
        /// Compares the whole byte, so it is true only when all flags are clear.
        /// </summary>
        public bool NoErrors => _buffer == 0;
        public bool TemperatureSensor1CommunicationsTimeout => _map[0];
        public bool TemperatureSensor1CrcError => _map[1];
        public bool HumiditySensor1CommunicationsTimeout => _map[2];
        public bool HumiditySensor1CrcError => _map[3];
        public bool TemperatureSensor2CommunicationsTimeout => _map[4];
        public bool TemperatureSensor2CrcError => _map[5];
        public bool HumiditySensor2CommunicationsTimeout => _map[6];
        public bool HumiditySensor2CrcError => _map[7];
    }
}
