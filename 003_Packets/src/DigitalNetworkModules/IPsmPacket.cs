/*
 * Read-only view of a PSM packet: its PsmPacketType, the bytes for file output, the 16-bit
 * sequence counters and the stored CRC.
 */
namespace Packets.DigitalNetworkModules
{
    public interface IPsmPacket
    {
        bool IsValid { get; }
        PsmPacketType PacketType { get; }
        byte[] PsmFileBuffer { get; }
        ushort TriggerSequence { get; }
        ushort DataSequence { get; }
        ushort Crc16 { get; }
    }
}
