/*
 * Contract for a disposable raw laser texture packet. It exposes per-point readings both as raw
 * ushort values and as elevation arrays in inches and millimetres. It also gives counts of
 * samples, dropouts and encoder ticks, together with speed, temperature, events and the CRC and
 * sequence fields.
 */
using System;

namespace Packets.DigitalNetworkModules
{
    /// <summary>
    /// File code:  0x1302
    ///             0x1305      -dual NMs
    ///             0x1306      -aggregate NMs
    ///             0x1303      -single NM in aggregate NMs
    /// </summary>
    public interface ITimeDomainRawTexturePacket : IDisposable
    {
        double AverageHeightIn { get; }
        byte[] FullBuffer { get; }
        byte[] FileBuffer { get; }
        byte[] Data { get; }
        ushort Crc16 { get; }
        ushort DataSequence { get; }
        Events Events { get; }
        bool IsValid { get; }
        ushort[] LaserPointData { get; }
        double[] LaserPointElevationIn { get; }
        double[] LaserPointElevationMillimeters { get; }
        double[] LaserPointElevationMillimetersNoAlarm { get; }
        int NumberOfDropouts { get; }
        int NumberOfEncoderTicks { get; }
        int NumberOfSamples { get; }
        double SpeedMph { get; }
        double TemperatureF { get; }
    }
}
