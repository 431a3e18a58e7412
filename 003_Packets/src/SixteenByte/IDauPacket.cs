using FenveDor;

namespace Packets.SixteenByte
{
    /// <summary>
    /// Common shape for the packets in this namespace: type number, raw data, length, validity,
    /// sequence number and converted samples.
    /// </summary>
    public interface IDauPacket
    {
        PacketNumberType PacketType { get; }
        byte[] Data { get; }
        int Length { get; }
        bool IsValid { get; }
        ushort SequenceNumber { get; }
        Sample[] Samples { get; }
    }
}
