/*
 * Wraps the error byte of a surface temperature packet as five named flags read from bits 0–4,
 * with bit 0 the least significant.
 */
using System.Collections;

namespace Packets.DigitalNetworkModules
{
    public class SurfaceTemperatureSensorErrors
    {
        private byte _buffer;
        private BitArray _map = new BitArray(8);

        public SurfaceTemperatureSensorErrors(byte map)
        {
            _buffer = map;
            _map = new BitArray(new byte[] { map });
        }

        /// <summary>
        /// Checks the whole byte, so bits 5–7 also count as errors.
        /// </summary>
        public bool NoErrors => _buffer == 0;
        public bool RaytekInitializationFailed => _map[0];
        public bool RaytekBurstStringError => _map[1];
        public bool RaytekSensorHeadError => _map[2];
        public bool RaytekSensorOverRange => _map[3];
        public bool RaytekSensorUnderRange => _map[4];
    }
}
