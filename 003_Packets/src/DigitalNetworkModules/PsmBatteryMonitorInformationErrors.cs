/*
 * Wraps the error byte of a battery monitor packet as eight named flags, with bit 0 the least
 * significant; each property reads one bit.
 */
using System.Collections;

namespace Packets.DigitalNetworkModules
{
    public class PsmBatteryMonitorInformationErrors
    {
        private byte _buffer;
        private BitArray _map = new BitArray(8);

        public PsmBatteryMonitorInformationErrors(byte map)
        {
            _buffer = map;
            // A BitArray built from one byte maps bit n to index n, so 0x80 sets only index 7.
            _map = new BitArray(new byte[] { map });
        }

        /// <summary>
        /// True only when the whole byte is zero.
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
