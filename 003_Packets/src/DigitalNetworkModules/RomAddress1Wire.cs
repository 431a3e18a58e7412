/*
 * Holds an eight-byte 1-Wire ROM address and formats it as eight two-digit uppercase hex values
 * separated by colons.
 */
namespace Packets.DigitalNetworkModules
{
    public class RomAddress1Wire
    {
        public byte[] Address { get; private set; }

        public RomAddress1Wire(byte[] rom)
        {
            // Any input that is not exactly eight bytes long leaves the address as all 0xFF, which
            // formats as FF:FF:FF:FF:FF:FF:FF:FF.
            Address = new byte[8] { 0xff, 0xff, 0xff, 0xff, 0xff, 0xff, 0xff, 0xff, };

            if (rom.Length == 8)
            {
                rom.CopyTo(Address, 0);
            }
        }

        public override string ToString()
        {
            return string.Format(
                "{0:X2}:{1:X2}:{2:X2}:{3:X2}:{4:X2}:{5:X2}:{6:X2}:{7:X2}",
                Address[0],
                Address[1],
                Address[2],
                Address[3],
                Address[4],
                Address[5],
                Address[6],
                Address[7]);
        }
    }
}
