/*
 * Assembles one firmware data-write packet for a module and exposes its bytes and its decoded
 * header fields.
 */
namespace Packets.Module
{
    public class FirmwareDataWrite45Plus : IFirmwareDataWrite
    {
        private byte[] _buffer = new byte[7];

        public FirmwareDataWrite45Plus(byte[] mac, byte[] data, ushort sequence)
        {
            // Layout: id 5, the MAC, the sequence big-endian at 7..8, the data, then a big-endian
            // CRC over all preceding bytes. The CRC is computed last, so it must follow every
            // other write.
            _buffer = new byte[1 + mac.Length + 2 + data.Length + 2];
            _buffer[0] = 5;

            if (mac.Length == 6)
            {
                System.Array.Copy(mac, 0, _buffer, 1, mac.Length);
            }

            _buffer[7] = System.BitConverter.GetBytes(sequence)[1];
            _buffer[8] = System.BitConverter.GetBytes(sequence)[0];

            System.Array.Copy(data, 0, _buffer, 1 + mac.Length + 2, data.Length);

            var crc = System.BitConverter.GetBytes(CyclicRedundancyCheck.Calculate(_buffer, 0, _buffer.Length-2));
            _buffer[_buffer.Length - 2] = crc[1];
            _buffer[_buffer.Length - 1] = crc[0];
        }

        public byte Id { get { return _buffer[0]; } }
        public string MACAddress { get { return string.Format("{0:x2}:{1:x2}:{2:x2}:{3:x2}:{4:x2}:{5:x2}", _buffer[1], _buffer[2], _buffer[3], _buffer[4], _buffer[5], _buffer[6]); } }

        public byte[] Buffer { get { return _buffer; } }

        /// <summary>
        /// Sequence 0x1234 is stored as 12 34 and read back as 0x1234.
        /// </summary>
        public ushort Sequence { get { return (ushort)((_buffer[7] << 8) | _buffer[8]); } }
    }
}
