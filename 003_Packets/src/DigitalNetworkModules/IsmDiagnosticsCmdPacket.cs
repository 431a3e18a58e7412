/*
 * Decodes a 17-byte ISM diagnostics command packet into scaled sensor readings and a status bit
 * field. The constructor copies the buffer, builds the status from bytes 4 and 5 and computes the
 * CRC over the first 15 bytes. Every other property reads the copied buffer on demand. LaserState
 * combines validity with a laser power derived from voltage times current.
 */
namespace Packets.DigitalNetworkModules
{
    public class IsmDiagnosticsCmdPacket : IIsmDiagnosticsExtPacket
    {
        /// <summary>
        /// Starts as an empty status, so it is non-null even when the constructor rejects the
        /// buffer length.
        /// </summary>
        public IsmDiagnosticsStatus Status { get; private set; } = new IsmDiagnosticsStatus();

        private ushort _crc;
        private byte[] _buffer = new byte[17];

        public IsmDiagnosticsCmdPacket() { }

        public IsmDiagnosticsCmdPacket(byte[] buffer)
        {
            if (buffer.Length == _buffer.Length)
            {
                buffer.CopyTo(_buffer, 0);

                Status = new IsmDiagnosticsStatus(new[]
                {
                    _buffer[4],
                    _buffer[5]
                });

                // A wrong-length buffer skips this and leaves _crc at 0, which IsValid treats as
                // invalid; a genuine computed CRC of 0 is rejected as well.
                _crc = CyclicRedundancyCheck.Calculate(_buffer, 0, _buffer.Length - 2);
            }
        }

        /// <summary>
        /// Checks that a CRC was computed and that it matches Crc16.
        /// </summary>
        public bool IsValid => _crc != 0 && _crc == Crc16;

        public int SpeedThresholdKph => _buffer[6];

        public int ProximitySpeedThresholdKph => _buffer[7];

        /// <summary>
        /// The byte is read as signed, so 0xF6 becomes -10 before scaling.
        /// </summary>
        public double HousingTempDegC => (sbyte)_buffer[8] * IsmDiagnosticConstants.TEMPERATURE_RESOLUTION;

        public int CoolingFanSpeedHz => _buffer[9];

        /// <summary>
        /// Half-unit steps: a raw 200 gives 100.0.
        /// </summary>
        public double LaserPowerModulation => _buffer[10] * 0.5;

        public double CameraVoltage => _buffer[11] * IsmDiagnosticConstants.VOLTAGE_RESOLUTION;

        public double CameraCurrent => _buffer[12] * IsmDiagnosticConstants.CURRENT_RESOLUTION;

        public double CameraPower => CameraVoltage * CameraCurrent;

        public double LaserVoltage => _buffer[13] * IsmDiagnosticConstants.VOLTAGE_RESOLUTION;

        public double LaserCurrent => _buffer[14] * IsmDiagnosticConstants.CURRENT_RESOLUTION;

        public double LaserPower => LaserVoltage * LaserCurrent;

        public IsmLaserState LaserState
        {
            get
            {
                if (IsValid)
                {
                    // Thresholds are checked in rising order, so the first limit the power falls
                    // under picks the state. An invalid packet always reads Disconnected.
                    if (LaserPower < IsmDiagnosticConstants.LASER_MAX_OFF_WATT) return IsmLaserState.Off;
                    if (LaserPower < IsmDiagnosticConstants.LASER_MAX_READY_WATT) return IsmLaserState.Ready;
                    if (LaserPower >= IsmDiagnosticConstants.LASER_MAX_READY_WATT) return IsmLaserState.LaserOn;
                }

                return IsmLaserState.Disconnected;
            }
        }

        /// <summary>
        /// Only one byte is read, so the sequence wraps at 256.
        /// </summary>
        public ushort DataSequence => _buffer[1];

        public ushort Crc16 => System.BitConverter.ToUInt16(_buffer, 15);
        /// <summary>
        /// This packet carries no trigger count; the value is always 0.
        /// </summary>
        public uint TriggerSequence => 0;
    }
}
