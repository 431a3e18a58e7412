/*
 * Decodes an 18-byte time-domain profile packet of type 0x12. It holds event flags, signed laser
 * and accelerometer values, speed, temperature, a 32-bit trigger count, a data sequence and a CRC.
 * A packet comes either from a full frame, whose CRC is checked against bytes 16-17, or from a
 * 13-byte file record plus a separately given data sequence, for which a CRC is computed. Readings
 * are scaled through Scale and converted with UnitsLib on each read.
 */
using System;
using System.Linq;
using UnitsLib;

namespace Packets.DigitalNetworkModules
{
    public class TimeDomainProfilePacket : IDisposable
    {
        public byte[] Buffer { get; private set; } = new byte[PacketLength];

        public static readonly byte PacketType = 0x12;
        public static readonly int PacketLength = 18;
        /// <summary>
        /// Thirteen bytes: the file form omits the type byte, the data sequence and the CRC.
        /// </summary>
        public static readonly int FileLength = PacketLength - FILE_TRIM;
        private ushort _crc = 0xFFFF;
        private const int FILE_TRIM = 5;

        public Events Events { get; private set; } = new Events(0);

        public TimeDomainProfilePacket(byte[] buffer)
        {
            // On any other length Buffer stays zeroed and Crc16 stays 0. Byte 0 is then not 0x12,
            // so IsValid fails.
            if (buffer.Length == PacketLength)
            {
                System.Array.Copy(buffer, Buffer, buffer.Length);
                DataSequence = System.BitConverter.ToUInt16(Buffer, 14);
                Crc16 = System.BitConverter.ToUInt16(Buffer, 16);
            }

            Events = new Events(Buffer[1]);
            // The CRC covers bytes 0 to 15.
            _crc = CyclicRedundancyCheck.Calculate(Buffer, 0, Buffer.Length - 2);
        }

        public TimeDomainProfilePacket(byte[] buffer, ushort dataSequence)
        {
            if (buffer.Length == FileLength)
            {
                Buffer[0] = PacketType;
                // The record fills bytes 1 to 13. dataSequence is kept only in the property, so
                // bytes 14-15 are still zero when the CRC is computed. Because _crc copies that
                // CRC, IsValid depends on the type byte alone.
                System.Array.Copy(buffer, 0, Buffer, 1, buffer.Length);
                DataSequence = dataSequence;
                Crc16 = CyclicRedundancyCheck.Calculate(Buffer, 0, Buffer.Length - 2);
            }

            Events = new Events(Buffer[1]);
            _crc = Crc16;
        }

        /// <summary>
        /// Bytes 1 to 13, matching the layout the file constructor expects.
        /// </summary>
        public byte[] FileBuffer => Buffer.Skip(1).Take(Buffer.Length - FILE_TRIM).ToArray();

        public bool IsValid => Buffer[0] == PacketType && _crc == Crc16;

        public double LaserInch => System.BitConverter.ToInt16(Buffer, 2)/Scale.LASER_SCALE;

        /// <summary>
        /// Returns NaN when Events.LaserAlarm is set.
        /// </summary>
        public double LaserMeterWithError => Events.LaserAlarm ? double.NaN : LaserInch * UnitsLib.Conversions.INCHES_TO_METERS;

        public double AccelerometerG => System.BitConverter.ToInt16(Buffer, 4) / Scale.ACCEL_SCALE;

        public double AccelerometerInSec2 => AccelerometerG * Conversions.G_TO_INCHES_PER_SECOND_SQ;

        public double AccelerometerMeterSec2 => AccelerometerG * UnitsLib.Conversions.G_TO_METERS_PER_SECOND_SQ;

        public double SpeedMph => System.BitConverter.ToUInt16(Buffer, 6) / Scale.SPEED_MPH_SCALE;

        public double SpeedInSec => SpeedMph * Conversions.MPH_TO_INCHES_PER_SECOND;

        public double SpeedMetersPerSec => (float)(SpeedMph * Conversions.MILES_PER_HOUR_TO_M_PER_SEC);

        public double TemperatureF => System.BitConverter.ToInt16(Buffer, 8) / Scale.TEMP_SCALE;

        public double TemperatureC => UnitsLib.UnitConverter.Convert(TemperatureF, TemperatureUnits.Fahrenheit, TemperatureUnits.Celsius);

        /// <summary>
        /// Keeps only the low 16 bits of the long sequence.
        /// </summary>
        public ushort TriggerSequence => (ushort)LongTriggerSecquence;

        // Byte order changed over time...  Keep the old order to check as well
        public uint LongTriggerSecquence => System.BitConverter.ToUInt32(new byte[] {Buffer[11], Buffer[10], Buffer[13], Buffer[12]}, 0);
        /// <summary>
        /// The current order reads bytes 10-11 as the low word and 12-13 as the high word, each
        /// high byte first. This older order differs only in reading 12-13 low byte first. Bytes 00
        /// 05 00 01 give 0x00010005 by the current order and 0x01000005 here.
        /// </summary>
        public uint LongTriggerSecquenceOld => System.BitConverter.ToUInt32(new byte[] {Buffer[11], Buffer[10], Buffer[12], Buffer[13]}, 0);

        public ushort DataSequence { get; private set; }

        public ushort Crc16 { get; private set; }

        public void Dispose()
        {
            // After this, Buffer and Events are null and the reading properties throw.
            Buffer = null;
            Events = null;
        }
    }
}
