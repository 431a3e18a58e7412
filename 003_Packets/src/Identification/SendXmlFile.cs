/*
 * Builds a packet that carries one numbered ASCII fragment of an XML file, and checks the
 * eight-byte acknowledgement that echoes the number.
 */
using System.Linq;

namespace Packets.Identification
{
    public class SendXmlFile
    {
        public static readonly byte Type = 0x0d;
        public static readonly int MAX_LENGTH = 1024;
        public static readonly byte ACK = 0x06;

        public static byte[] Send(byte[] mac, ushort num, string s)
        {
            // Layout: the type, six MAC bytes, num big-endian at 7..8, the text from byte 9, then
            // a big-endian CRC over everything before it. ASCII encodes one byte per character, so
            // s.Length sizes the text.
            var p = new byte[9 + s.Length + 2];
            p[0] = SendXmlFile.Type;

            if (mac.Length == 6)
            {
                System.Array.Copy(mac, 0, p, 1, mac.Length);

                var bytesNum = System.BitConverter.GetBytes(num).Reverse().ToArray();
                System.Array.Copy(bytesNum, 0, p, 7, bytesNum.Length);

                var bytesStr = System.Text.Encoding.ASCII.GetBytes(s);
                System.Array.Copy(bytesStr, 0, p, 9, bytesStr.Length);

                var crc = System.BitConverter.GetBytes(CyclicRedundancyCheck.Calculate(p, 0, p.Length - 2));
                p[p.Length - 2] = crc[1];
                p[p.Length - 1] = crc[0];
            }

            return p;
        }

        public static bool Reply(byte[] packet, out ushort num)
        {
            if ((packet.Length != 8) || (packet[0] != ACK) || (packet[1] != SendXmlFile.Type))
            {
                num = 0;
                return false;
            }

            // Bytes 4 and 5 are not read. The CRC in bytes 6..7 is big-endian.
            num = (ushort)((packet[2] << 8) | packet[3]);

            var crc = (ushort)((packet[6] << 8) | packet[7]);

            var crcCalc = CyclicRedundancyCheck.Calculate(packet, 0, packet.Length - 2);

            return crc == crcCalc;
        }
    }
}
