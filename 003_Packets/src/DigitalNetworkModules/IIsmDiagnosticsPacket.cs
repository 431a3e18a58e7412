/*
 * Read-only view of an ISM diagnostics packet: validity, status, two sequence counters and fan
 * speed.
 */
namespace Packets.DigitalNetworkModules
{
    public interface IIsmDiagnosticsPacket
    {
        bool IsValid { get; }
        IsmDiagnosticsStatus Status { get; }
        uint TriggerSequence { get; }
        ushort DataSequence { get; }
        int CoolingFanSpeedHz { get; }
    }
}
