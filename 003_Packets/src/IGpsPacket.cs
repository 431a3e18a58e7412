/*
 * Read-only view of a decoded GPS packet. It gives position, time, elevation, course, speed and
 * fix details, flags named after the GGA and RMC sentences, and validity, CRC, sequence and
 * trigger fields. Samples returns the readings as FenveDor sample records.
 */
using FenveDor;
using System;

namespace Packets
{
    public interface IGpsPacket
    {
        float CourseOverGround { get; }
        ushort Crc16 { get; }
        bool DataOK { get; }
        DateTime DateAndTime { get; }
        bool DifferentialGPS { get; }
        float Elevation { get; }
        float Geoid { get; }
        bool GGA { get; }
        float HDOP { get; }
        bool IsValid { get; }
        double Latitude { get; }
        double Longitude { get; }
        float MagneticVariation { get; }
        bool MagneticVariationDirectionWest { get; }
        byte PacketTypeNumber { get; }
        bool RMC { get; }
        Sample[] Samples { get; }
        byte Satellites { get; }
        ushort Sequence { get; }
        double SpeedOverGroundMPH { get; }
        GpsLinkStatus Status { get; }
        string StatusString { get; }
        uint Trigger { get; }
    }
}
