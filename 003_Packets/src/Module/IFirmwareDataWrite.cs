/*
 * One firmware data write: a one-byte id, a MAC address string and the bytes to write.
 */
namespace Packets.Module
{
    public interface IFirmwareDataWrite
    {
        byte Id { get; }
        string MACAddress { get; }
        byte[] Buffer { get; }
     }
}
