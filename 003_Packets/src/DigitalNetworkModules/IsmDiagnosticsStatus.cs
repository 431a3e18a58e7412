/*
 * Unpacks two status bytes into named flags through a BitArray indexed by StatusBit values. It
 * also keeps one counter, shared by every instance, of consecutive statuses where laser power is
 * on while the laser switch is off. Once more than ten such statuses arrive in a row, the static
 * LaserMOSFETError event is raised.
 */
using System.Collections;

namespace Packets.DigitalNetworkModules
{
    public class IsmDiagnosticsStatus
    {
        /// <summary>
        /// The two bytes as one number, with the first byte low on a little-endian machine.
        /// </summary>
        public ushort Int { get; private set; }

        public delegate void LaserMOSFETErrorHandler();
        public static event LaserMOSFETErrorHandler LaserMOSFETError;

        BitArray _field = new BitArray(16);

        public IsmDiagnosticsStatus() { }
        public IsmDiagnosticsStatus(byte[] status)
        {
            Int = System.BitConverter.ToUInt16(status, 0);
            // BitArray numbers bits from bit 0 of the first byte, so index 8 is bit 0 of the
            // second byte.
            _field = new BitArray(status);

            // Every construction from a byte array, by any packet class, updates the shared
            // counter. The 11th consecutive mismatched status and each one after it fire the
            // event, and any other status resets the count to zero. The parameterless constructor
            // leaves the counter alone.
            if (!LaserPowerSwitchOn && LaserPowerOn)
            {
                _laserMosfetError++;
                if (_laserMosfetError > 10)
                {
                    LaserMOSFETError?.Invoke();
                }
            }
            else
            {
                _laserMosfetError = 0;
            }
        }

        public bool ProximitySensorEnabled => _field[(int)StatusBit.ProximitySensorEnabled];
        public bool ProximitySensorReading => _field[(int)StatusBit.ProximitySensorReading];
        public bool WarningLightEnabled => _field[(int)StatusBit.WaningLightEnable];
        public bool CameraPowerSwitchOn => _field[(int)StatusBit.CameraPowerSwitchOn];
        public bool CoolingPowerSwitchOn => _field[(int)StatusBit.CoolingPowerSwitchOn];
        public bool LaserPowerSwitchOn => _field[(int)StatusBit.LaserPowerSwitchOn];
        public bool WatchDogTimeout => _field[(int)StatusBit.WatchDogTimeout];
        public bool ProximitySensorLatch => _field[(int)StatusBit.ProximitySensorLatch];
        public bool LaserSpeedLockout => _field[(int)StatusBit.LaserSpeedLockout];
        public bool CameraPowerOn => _field[(int)StatusBit.CameraPowerOn];
        public bool LaserPowerOn => _field[(int)StatusBit.LaserPowerOn];
        public bool LaserModulationOn => _field[(int)StatusBit.LaserModulationOn];
        public bool ImuPresent => _field[(int)StatusBit.ImuPresent];
        /// <summary>
        /// These two invert their fault bits, so true means the bit is clear.
        /// </summary>
        public bool ImuSelfTestPassed => !_field[(int)StatusBit.ImuSelfTestFailed];
        public bool ProxSelftTestPassed => !_field[(int)StatusBit.ProxSelftTestFault];

        static int _laserMosfetError = 0;
    }
}
