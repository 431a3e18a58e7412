/*
 * Common shape of a network module packet: its type code, its length and the bytes that are
 * written to file.
 */
namespace Packets.DigitalNetworkModules
{
    public interface IDigitalNetworkModulesPacket
    {
        DnmType PacketType { get; }
        int PacketLength { get; }
        byte[] FileBuffer { get; }
    }
}
