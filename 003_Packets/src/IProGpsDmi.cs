/*
 * Read-only view of a ProGPS DMI packet: three speed readings, GPS and calibration quality,
 * counters and converted samples. ProGpsDmiExt implements it from a 22-byte frame.
 */
using FenveDor;
namespace Packets
{
    public interface IProGpsDmi
    {
        ProGpsDmiCalibration CalibrationQuality { get; }
        byte CommunicationErrors { get; }
        ushort Crc16 { get; }
        ProGpsDmiQuality GpsQuality { get; }
        double GpsSpeed { get; }
        bool IsOBD2HighResolution { get; }
        bool IsValid { get; }
        double Obd2Speed { get; }
        double OutputSpeed { get; }
        byte PacketTypeNumber { get; }
        float QuadEdgesMillimeters { get; }
        Sample[] Samples { get; }
        ushort Sequence { get; }
        uint Trigger { get; }
    }
}
