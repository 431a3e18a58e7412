/*
 * Decodes a rollover packet carrying a 32-bit trigger count and a data sequence, with a CRC over
 * bytes 0–7 checked against bytes 8–9.
 */
namespace Packets.DigitalNetworkModules
{
    public class PsmRollover : IPsmPacket
    {
        private byte[] _buffer = new byte[16];
        private ushort _crc = ushort.MaxValue;

        public PsmRollover(byte[] buffer)
        {
            // A 10-byte buffer fills the first ten bytes and leaves the rest zero; the CRC covers
            // bytes 0–7 either way.
            if (buffer.Length == _buffer.Length || buffer.Length == 10)
            {
                buffer.CopyTo(_buffer, 0);
                _crc = CyclicRedundancyCheck.Calculate(_buffer, 0, 8);
            }
        }

        public bool IsValid => (_crc != 0) && (_crc == Crc16);
        public PsmPacketType PacketType => (PsmPacketType)_buffer[0];
        public byte[] PsmFileBuffer => _buffer;
        public uint TotalTriggerSequence => (uint)(_buffer[2] | _buffer[3] << 8 | _buffer[4] << 16 | _buffer[5] << 24);
        /// <summary>
        /// The low 16 bits of TotalTriggerSequence.
        /// </summary>
        public ushort TriggerSequence => (ushort)(_buffer[2] | _buffer[3] << 8);
        public ushort DataSequence => (ushort)(_buffer[6] | _buffer[7] << 8);
        public ushort Crc16 => (ushort)(_buffer[8] | _buffer[9] << 8);
    }
}
