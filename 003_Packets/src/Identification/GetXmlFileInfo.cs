/*
 * Builds the seven-byte type-plus-MAC request for XML file information and parses the eight-byte
 * acknowledged reply that carries the file size.
 */
namespace Packets.Identification
{
    public class GetXmlFileInfo
    {
        public static readonly byte Type = 0x0a;
        private static readonly byte ACK = 0x06;

        public static byte[] Send(byte[] mac)
        {
            var p = new byte[7];
            p[0] = GetXmlFileInfo.Type;

            if (mac.Length == 6)
            {
                System.Array.Copy(mac, 0, p, 1, mac.Length);
            }

            return p;
        }

        public static bool Reply(byte[] packet, out uint size)
        {
            if ((packet.Length != 8) || (packet[0] != ACK) || (packet[1] != GetXmlFileInfo.Type))
            {
                size = 0;
                return false;
            }

            // Bytes 2..5 are read big-endian, so 00 00 04 00 gives 1024. The CRC in the last two
            // bytes is also big-endian and covers bytes 0..5.
            var bytes = new byte[] { packet[5], packet[4], packet[3], packet[2] };
            size = System.BitConverter.ToUInt32(bytes, 0);

            var bytesCrc = new byte[] { packet[packet.Length - 1], packet[packet.Length - 2] };
            var crc = System.BitConverter.ToUInt16(bytesCrc, 0);
            var crcCalc = CyclicRedundancyCheck.Calculate(packet, 0, packet.Length - 2);

            return crc == crcCalc;
        }
    }
}
