/*
 * Builds the packet that announces an XML file's size to a module, and parses the acknowledgement
 * that echoes that size.
 */
using System.Linq;

namespace Packets.Identification
{
    public class SendXmlFileInfo
    {
        public static readonly byte Type = 0x0b;
        public static readonly byte ACK = 0x06;
        public static readonly byte NAK = 0x15;

        public static byte[] Send(byte[] mac, uint size)
        {
            // The type, six MAC bytes and the size big-endian at 7..10 fill all eleven bytes. A
            // MAC of another length leaves only the type set.
            var p = new byte[9 + 2];
            p[0] = SendXmlFileInfo.Type;

            if (mac.Length == 6)
            {
                System.Array.Copy(mac, 0, p, 1, mac.Length);

                var bytesNum = System.BitConverter.GetBytes(size).Reverse().ToArray();
                System.Array.Copy(bytesNum, 0, p, 7, bytesNum.Length);
            }

            return p;
        }

        public static bool Reply(byte[] packet, out uint size)
        {
            if ((packet.Length != 8) || (packet[0] != ACK) || (packet[1] != SendXmlFileInfo.Type))
            {
                size = 0;
                return false;
            }

            // Reversing bytes 2..5 gives the big-endian size on little-endian hardware, so 00 00
            // 04 00 reads as 1024.
            size = System.BitConverter.ToUInt32(packet.Skip(2).Take(4).Reverse().ToArray(), 0);

            var crc = (ushort)((packet[6] << 8) | packet[7]);

            var crcCalc = CyclicRedundancyCheck.Calculate(packet, 0, packet.Length - 2);

            return crc == crcCalc;
        }
    }
}
