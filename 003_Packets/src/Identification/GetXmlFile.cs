/*
 * Builds a request for a numbered XML fragment and parses the acknowledged reply that holds that
 * number and the ASCII text.
 */
using System.Collections.Generic;

namespace Packets.Identification
{
    public class GetXmlFile
    {
        public static readonly byte Type = 0x0c;
        private static readonly byte ACK = 0x06;

        /// <summary>
        /// Nine bytes: the type, six MAC bytes, then num high byte first on little-endian hardware.
        /// A MAC of another length leaves every byte but the type zero.
        /// </summary>
        public static byte[] Send(byte[] mac, ushort num)
        {
            var p = new byte[9];
            p[0] = GetXmlFile.Type;

            if (mac.Length == 6)
            {
                System.Array.Copy(mac, 0, p, 1, mac.Length);

                var bytes = System.BitConverter.GetBytes(num);
                p[p.Length - 2] = bytes[1];
                p[p.Length - 1] = bytes[0];
            }

            return p;
        }

        public static bool Reply(byte[] packet, out ushort num, out string s)
        {
            if ((packet.Length <= 8) || (packet[0] != ACK) || (packet[1] != GetXmlFile.Type))
            {
                num = 0;
                s = string.Empty;
                return false;
            }

            // The text runs from byte 4 up to the CRC, so a 10-byte packet gives four characters.
            // num and the text are set even when the CRC check then fails.
            var bytes = new List<byte>(packet).GetRange(4, packet.Length - 2 - 4).ToArray();

            var bytesNum = new byte[] { packet[3], packet[2] };
            num = System.BitConverter.ToUInt16(bytesNum, 0);

            s = System.Text.Encoding.ASCII.GetString(bytes);

            var crc = System.BitConverter.ToUInt16(packet, packet.Length - 2);

            var crcCalc = CyclicRedundancyCheck.Calculate(packet, 0, packet.Length - 2);

            return crc == crcCalc;
        }
    }
}
