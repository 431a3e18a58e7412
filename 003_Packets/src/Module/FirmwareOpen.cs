/*
 * Builds the seven-byte firmware-open command: an id byte, 6 when pic is true and 2 otherwise,
 * followed by the MAC.
 */
namespace Packets.Module
{
    public class FirmwareOpen
    {
        private byte[] _buffer = new byte[7];

        public FirmwareOpen(byte[] mac, bool pic = false)
        {
            _buffer[0] = (byte)(pic ? 6 : 2);

            if (mac.Length == 6)
            {
                System.Array.Copy(mac, 0, _buffer, 1, mac.Length);
            }
        }

        public byte Id
        {
            get { return _buffer[0]; }
        }

        /// <summary>
        /// Shows the six bytes as two-digit lowercase hex pairs joined by colons.
        /// </summary>
        public string MACAddress
        {
            get { return string.Format("{0:x2}:{1:x2}:{2:x2}:{3:x2}:{4:x2}:{5:x2}", _buffer[1], _buffer[2], _buffer[3], _buffer[4], _buffer[5], _buffer[6]); }
        }

        public byte[] Buffer { get { return _buffer; } }
    }
}
