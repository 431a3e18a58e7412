/*
 * Decodes the 12-byte ISM diagnostics packet: status bits from bytes 2-3, fan speed, a 16-bit
 * trigger sequence and a data sequence. A CRC is computed over bytes 0 to 9 and compared with
 * bytes 10-11. A buffer of any other length leaves Status null and _crc 0, which IsValid reports
 * as invalid.
 */
namespace Packets.DigitalNetworkModules
{
    public class IsmDiagnosticsPacket : IIsmDiagnosticsPacket
    {
        public IsmDiagnosticsStatus Status { get; private set; }

        private ushort _crc;
        private byte[] _buffer = new byte[Length];

        public IsmDiagnosticsPacket() { }

        public IsmDiagnosticsPacket(byte[] buffer)
        {
            if (buffer.Length == _buffer.Length)
            {
                buffer.CopyTo(_buffer, 0);

                Status = new IsmDiagnosticsStatus(new[]
                {
                    _buffer[2],
                    _buffer[3]
                });

                _crc = CyclicRedundancyCheck.Calculate(_buffer, 0, _buffer.Length - 2);
            }
        }

        public bool IsValid => _crc != 0 && _crc == Crc16;

        public int CoolingFanSpeedHz => _buffer[5];

        /// <summary>
        /// Only 16 bits are carried even though the result is a uint, so the value wraps after
        /// 65535.
        /// </summary>
        public uint TriggerSequence => _buffer[6] | (uint)_buffer[7] << 8;

        public ushort DataSequence => (ushort)(_buffer[8] | (_buffer[9] << 8));

        public ushort Crc16 => (ushort)(_buffer[10] | (_buffer[11] << 8));

        public static readonly int Length = 12;
    }
}
