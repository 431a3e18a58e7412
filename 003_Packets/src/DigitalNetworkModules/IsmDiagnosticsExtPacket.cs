/*
 * Decodes a 20-byte extended ISM diagnostics packet. It holds status bits in bytes 1-2, scaled
 * readings in bytes 3-11, a 32-bit trigger sequence, a data sequence and a trailing CRC computed
 * over the first 18 bytes. The constructor checks only the length. A mismatch leaves Status null
 * and _crc 0, so IsValid is false.
 */
namespace Packets.DigitalNetworkModules
{
    public class IsmDiagnosticsExtPacket : IIsmDiagnosticsExtPacket
    {
        public IsmDiagnosticsStatus Status { get; private set; }

        private ushort _crc;

        byte[] _buffer = new byte[Length];

        public IsmDiagnosticsExtPacket() { }

        public IsmDiagnosticsExtPacket(byte[] buffer)
        {
            if (buffer.Length == _buffer.Length)
            {
                buffer.CopyTo(_buffer, 0);

                Status = new IsmDiagnosticsStatus(new[]
                {
                    _buffer[1],
                    _buffer[2]
                });

                _crc = CyclicRedundancyCheck.Calculate(_buffer, 0, _buffer.Length - 2);
            }
        }

        public bool IsValid => _crc != 0 && _crc == Crc16;

        public int SpeedThresholdKph => _buffer[3];

        public int ProximitySpeedThresholdKph => _buffer[4];

        /// <summary>
        /// Signed byte, so 0xF6 is -10 before scaling.
        /// </summary>
        public double HousingTempDegC => (sbyte)_buffer[5] * IsmDiagnosticConstants.TEMPERATURE_RESOLUTION;

        public int CoolingFanSpeedHz => _buffer[6];

        public double LaserPowerModulation => _buffer[7] * 0.5;

        public double CameraVoltage => _buffer[8] * IsmDiagnosticConstants.VOLTAGE_RESOLUTION;

        public double CameraCurrent => _buffer[9] * IsmDiagnosticConstants.CURRENT_RESOLUTION;

        public double LaserVoltage => _buffer[10] * IsmDiagnosticConstants.VOLTAGE_RESOLUTION;

        public double LaserCurrent => _buffer[11] * IsmDiagnosticConstants.CURRENT_RESOLUTION;

        /// <summary>
        /// Bytes 12-13 are the high word and 14-15 the low word, each low byte first: 01 00 02 00
        /// gives 0x00010002 = 65538.
        /// </summary>
        public uint TriggerSequence => (uint)(_buffer[12] << 16) | (uint)(_buffer[13] << 24) | (uint)_buffer[14] | (uint)(_buffer[15] << 8);

        /// <summary>
        /// Bytes 16-17, like the CRC at 18-19, are read in machine byte order.
        /// </summary>
        public ushort DataSequence => System.BitConverter.ToUInt16(_buffer, 16);

        public ushort Crc16 => System.BitConverter.ToUInt16(_buffer, 18);

        public static readonly int Length = 20;
    }
}
