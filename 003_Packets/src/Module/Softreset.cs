/*
 * Builds the seven-byte soft reset command, id 9 followed by the MAC. A MAC of another length
 * leaves those six bytes zero, and MACAddress then shows zeros.
 */
namespace Packets.Module
{
    public class Softreset
    {
        private byte[] _buffer = new byte[7];

        public Softreset(byte[] mac)
        {
            _buffer[0] = 9;

            if (mac.Length == 6)
            {
                System.Array.Copy(mac, 0, _buffer, 1, mac.Length);
            }
        }

        public byte Id { get { return _buffer[0]; } }
        public string MACAddress { get { return string.Format("{0:x2}:{1:x2}:{2:x2}:{3:x2}:{4:x2}:{5:x2}", _buffer[1], _buffer[2], _buffer[3], _buffer[4], _buffer[5], _buffer[6]); } }

        public byte[] Buffer { get { return _buffer; } }
    }
}
