/*
 * Read-only view of extended ISM diagnostics. Currents, voltages, temperature and laser modulation
 * are doubles, while fan speed and the two speed thresholds are integers in the units their names
 * give.
 */
namespace Packets.DigitalNetworkModules
{
    public interface IIsmDiagnosticsExtPacket
    {
        double CameraCurrent { get; }
        double CameraVoltage { get; }
        int CoolingFanSpeedHz { get; }
        double HousingTempDegC { get; }
        double LaserCurrent { get; }
        double LaserPowerModulation { get; }
        double LaserVoltage { get; }
        int ProximitySpeedThresholdKph { get; }
        int SpeedThresholdKph { get; }
        IsmDiagnosticsStatus Status { get; }
    }
}
