namespace Packets.DigitalNetworkModules
{
    /// <summary>
    /// Read-only view of an IMU time-domain sample: scaled gyro, accelerometer, temperature and
    /// speed values, plus raw counters. It has two separate integrity checks, IsCrcValid and
    /// ChecksumValid, and a FileBuffer of bytes for output.
    /// </summary>
    public interface IIsmTimeDomainImu
    {
        double AcclX { get; }
        double AcclY { get; }
        double AcclZ { get; }
        ushort Checksum { get; }
        bool ChecksumValid { get; }
        ushort Count { get; }
        ushort Crc16 { get; }
        ushort DataSequence { get; }
        Events Events { get; }
        byte[] FileBuffer { get; }
        double GyroX { get; }
        double GyroY { get; }
        double GyroZ { get; }
        bool IsCrcValid { get; }
        double SpeedMph { get; }
        double Temperature { get; }
        uint TriggerSequence { get; }
    }
}
