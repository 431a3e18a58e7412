namespace Packets.DigitalNetworkModules
{
    /// <summary>
    /// Read-only view of a spatial domain packet, with both a 16-bit TriggerSequence and a widened
    /// 32-bit LongTriggerSequence.
    /// </summary>
    public interface ISpatialDomainPacket
    {
        Events Events { get; }
        ushort DataSequence { get; }
        bool IsValid { get; }
        uint LongTriggerSequence { get; }
        double ProfileIn { get; }
        double LaserIn { get; }
        double SpeedMph { get; }
        ushort TriggerSequence { get; }
    }
}
