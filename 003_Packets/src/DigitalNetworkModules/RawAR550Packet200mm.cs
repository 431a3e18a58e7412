using System;
using UnitsLib;

namespace Packets.DigitalNetworkModules
{
    /// <inheritdoc />
    public class RawAR550Packet200mm : ITimeDomainRawTexturePacket
    {
        /// <summary>
        /// SCALE_MM = -200 / 2 / 8192 = -0.01220703125 mm per count. It reaches only SCALE_IN and
        /// so ConvertToElevationIn. Conversion builds its own slope from RANGE_MM.
        /// </summary>
        private const double RANGE_MM = 200.0;//mm
        private const double SCALE_MM = -RANGE_MM / 2 / 8192;//mm
        private const double OFFSET_MM = 100.0;//mm

        private readonly double RANGE_IN = RANGE_MM * Conversions.MILLIMETERS_TO_INCHES;//in
        private readonly double SCALE_IN = SCALE_MM * Conversions.MILLIMETERS_TO_INCHES; //in
        private readonly double OFFSET_IN = RANGE_MM * Conversions.MILLIMETERS_TO_INCHES / 2; //in

        /// <summary>
        /// 522 bytes in all. There are 2 header bytes, and byte 1 holds the event bits. Then come
        /// 168 samples of 3 bytes at 2..505, sensor and status fields at 506..519, and the stored
        /// CRC at 520..521.
        /// </summary>
        public static readonly int LENGTH = 512 + 10;

        private byte[] _buffer = new byte[LENGTH];
        private Events _events = new Events(0);
        /// <summary>
        /// 0xFFFF is kept when the constructor rejects the buffer. The zeroed buffer then gives a
        /// stored CRC of 0, so IsValid is false.
        /// </summary>
        private UInt16 _calculatedCrc = 0xFFFF;
        private bool _setDropouts;

        /// <summary>
        /// Constructor
        /// </summary>
        /// <param name="buffer"> Packet buffer</param>
        /// <param name="setDropouts">
        /// If true, SetDropouts sets all Optocator data (bits 0-13) to 1000 0000 0000 000 (MSB-LSB).
        /// Default value is false
        /// </param>
        public RawAR550Packet200mm(byte[] buffer, bool setDropouts = false)
        {
            _setDropouts = setDropouts;
            // Only a buffer of exactly LENGTH bytes is taken. Any other length leaves the all-zero
            // buffer and Events(0), and a null buffer throws here.
            if (buffer.Length == LENGTH)
            {
                Array.Copy(buffer, _buffer, buffer.Length);
                _events = new Events(buffer[1]);
                // The CRC covers every byte except the last two, which hold the stored CRC that
                // Crc16 reads.
                _calculatedCrc = CyclicRedundancyCheck.Calculate(_buffer, 0, _buffer.Length - 2);
            }
        }

        #region IDisposable implementation
        private bool _disposed = false;
        /// <summary>
        /// Only the Events reference is dropped, so Events returns null after disposal.
        /// </summary>
        protected virtual void Dispose(bool disposing)
        {
            if (!_disposed)
            {
                if (disposing)
                {
                    _events = null;
                }
            }

            _disposed = true;
        }

        public void Dispose()
        {
            Dispose(true);
            GC.SuppressFinalize(this);
        }
        #endregion

        /// <summary>
        /// Full buffer
        /// </summary>
        public byte[] FullBuffer => _buffer;

        /// <summary>
        /// Buffer compliance with Optocator format
        /// </summary>
        public byte[] FileBuffer
        {
            get
            {
                // 336 = 168 samples × 2 bytes. Each sample is written high byte first: bit 7 is
                // the dropout, bit 6 the encoder tick, and bits 0-5 the top of the 14-bit value.
                // The low byte follows. _setDropouts is not applied here.
                byte[] buffer = new byte[336];
                int j = 0;
                for (int i = 2; i < 505; i += 3)
                {
                    int alarm = IsAlarm(_buffer[i], _buffer[i + 1]) ? 0x80 : 0x00;
                    int encoder = IsEncoder(_buffer[i + 2]) ? 0x40 : 0x00;
                    buffer[j] = (byte)(alarm | encoder | (_buffer[i + 1] & 0x3F));
                    buffer[j + 1] = _buffer[i];

                    j += 2;
                }
                return buffer;
            }
        }

        /// <summary>
        /// Laser Points Packet Data
        /// </summary>
        public byte[] Data
        {
            get
            {
                // NumberOfSamples is always 168, so this copies the 504 raw sample bytes, flag
                // bytes included.
                byte[] buffer = new byte[NumberOfSamples * 3];
                Array.Copy(_buffer, 2, buffer, 0, buffer.Length);
                return buffer;
            }
        }

        /// <summary>
        /// CRC16 validation
        /// </summary>
        public bool IsValid => _calculatedCrc == Crc16;

        /// <summary>
        /// Events
        /// </summary>
        public Events Events => _events;

        /// <summary>
        /// Laser point data
        /// </summary>
        public UInt16[] LaserPointData
        {
            get
            {
                // For each 3-byte sample, byte i gives bits 0-7 and the low 6 bits of byte i+1
                // give bits 8-13. Bit 2 of byte i+2 becomes bit 14, and a dropout becomes bit 15.
                // For example, bytes 0x34, 0x12, 0x04 give 0x5234.
                UInt16[] laserPointData = new UInt16[168];
                int j = 0;
                try
                {
                    for (int i = 2; i < 505; i += 3)
                    {
                        // With _setDropouts every sample gets bit 15, and the 14 value bits are
                        // kept.
                        int alarm = _setDropouts || IsAlarm(_buffer[i], _buffer[i + 1]) ? 0x8000 : 0x0000;
                        int encoder = IsEncoder(_buffer[i + 2]) ? 0x4000 : 0x0000;
                        laserPointData[j] = (UInt16)(alarm | encoder | ((_buffer[i + 1] & 0x3F) << 8) | _buffer[i]);

                        j += 1;
                    }
                }
                catch { }
                return laserPointData;
            }
        }

        /// <summary>
        /// Convert Laser Point Data (uint16) to Elevation (in) 
        /// </summary>
        /// <param name="raw"> Avg of single laser point: Avg of Left Channel + Avg of Right Channel / 2</param>
        /// <returns></returns>
        public double ConvertToElevationIn(UInt16 raw)
        {
            // This formula is separate from Conversion and uses only the low 14 bits. Raw 0 gives
            // OFFSET_IN, which is 100 mm in inches. Raw 8192 gives 8192 × -0.01220703125 + 100 =
            // 0 mm, in inches.
            return (raw & 0x3FFF) * SCALE_IN + OFFSET_IN;
        }

        /// <summary>
        /// Laser Point Data; elevation (in)
        /// </summary>
        public double[] LaserPointElevationIn
        {
            get
            {
                // A fresh array is built on each get, so scaling it in place touches no shared
                // state.
                double[] laserPoints = LaserPointElevationMillimeters;
                for (int i = 0; i < laserPoints.Length; ++i)
                    laserPoints[i] *= Conversions.MILLIMETERS_TO_INCHES;
                return laserPoints;
            }
        }

        /// <summary>
        /// Laser Point Data; elevation (mm)
        /// </summary>
        public double[] LaserPointElevationMillimeters
        {
            get
            {
                // Conversion masks off bits 14 and 15, so the flags do not change the elevation. A
                // dropout sample has value 0 and comes out as +100 mm.
                var laserPointData = LaserPointData;
                double[] laserPointElevations = new double[laserPointData.Length];
                try
                {
                    for (int i = 0; i < laserPointElevations.Length; ++i)
                        laserPointElevations[i] = Conversion(laserPointData[i]);
                }
                catch (Exception e) { System.Console.WriteLine(e); }
                return laserPointElevations;
            }
        }

        /// <summary>
        /// Laser Point Data; elevation (mm)
        /// </summary>
        public double[] LaserPointElevationMillimetersNoAlarm
        {
            get
            {
                double[] laserPointElevations = LaserPointElevationMillimeters;
                var laserPointData = LaserPointData;
                for (int i = 0; i < laserPointElevations.Length; ++i)
                {
                    if ((laserPointData[i] & 0x8000) != 0) { laserPointElevations[i] = 0.0; }
                }
                return laserPointElevations;
            }
        }

        /// <summary>
        /// Calculate laser point elevation from 32-bit raw value
        /// </summary>
        /// <param name="value"> Packet data </param>
        ///  <param name="scale100mm">
        ///  Optional scale; if 0 the default scale is used
        ///  </param>
        /// <returns></returns>
        private static double Conversion(int value, double scale100mm = 0.0)
        {
            // The default slope is -200 / 16383 mm per count. Raw 0 gives 100 mm, 8192 gives about
            // -0.006 mm, and 16383 gives -100 mm. With a scale, a value equal to scale100mm maps
            // to 0 mm. Every caller in this class passes no scale.
            if (scale100mm == 0)
                return   (value & 0x3FFF) * (-RANGE_MM / 16383) + OFFSET_MM;
            else
                return   (value & 0x3FFF) / scale100mm * -100 + OFFSET_MM;
        }

        /// <summary>
        /// Is Optocator Encoder tick
        /// </summary>
        /// <param name="b"> Packet data</param>
        /// <returns></returns>
        private bool IsEncoder(byte b) => ((b & 0x04) != 0);

        /// <summary>
        /// CNT
        /// </summary>
        /// <param name="b"> Packet data</param>
        /// <returns></returns>
        public int CntIN(byte b) => (b & 0xF0) >> 4;

        /// <summary>
        /// Is Optocator alarm
        /// </summary>
        /// <param name="msb"> MSB packet data</param>
        /// <param name="lsb"> LSB packet data</param>
        /// <returns></returns>
        private bool IsAlarm(byte msb, byte lsb) => (msb == 0) && (lsb == 0);

        /// <summary>
        /// Number of samples (all)
        /// </summary>
        public int NumberOfSamples => LaserPointData.Length;

        /// <summary>
        /// Number of Optocator drop outs
        /// </summary>
        public int NumberOfDropouts
        {
            get
            {
                int nDropouts = 0;
                try
                {
                    // This counts from the raw bytes, so _setDropouts does not change it, unlike
                    // bit 15 of LaserPointData.
                    for (int i = 2; i < 505; i += 3)
                    {
                        if (IsAlarm(_buffer[i], _buffer[i + 1]))
                            nDropouts += 1;
                    }
                }
                catch (Exception) { }
                return nDropouts;
            }
        }

        /// <summary>
        /// Number of Optocator encoder ticks
        /// </summary>
        public int NumberOfEncoderTicks
        {
            get
            {
                int nEncoderTicks = 0;
                try
                {
                    // The encoder tick is bit 2 of each sample's third byte.
                    for (int i = 2; i < 505; i += 3)
                    {
                        if (IsEncoder(_buffer[i + 2]))
                            nEncoderTicks += 1;
                    }
                }
                catch (Exception) { }
                return nEncoderTicks;
            }
        }

        /// <summary>
        /// Optocator Serial Number
        /// </summary>
        public UInt16 SerialNumber => BitConverter.ToUInt16(_buffer, 506);

        /// <summary>
        /// Optocator Base Distance
        /// </summary>
        public UInt16 BaseDistance => BitConverter.ToUInt16(_buffer, 508);

        /// <summary>
        /// Optocator Measurement Range
        /// </summary>
        public UInt16 MeasurementRange => BitConverter.ToUInt16(_buffer, 510);

        /// <summary>
        /// Packet counter AR550
        /// </summary>
        public byte AR550PacketCount => _buffer[512];

        /// <summary>
        /// Packet checksum AR550
        /// </summary>
        public byte AR550PacketChecksum => _buffer[513];

        /// <summary>
        /// Speed in mile per hour
        /// </summary>
        public double SpeedMph => BitConverter.ToUInt16(_buffer, 514) / Scale.SPEED_MPH_SCALE;

        /// <summary>
        /// Temperature in Fahrenheit
        /// </summary>
        public double TemperatureF => BitConverter.ToUInt16(_buffer, 516) / Scale.TEMP_SCALE;

        /// <summary>
        /// Data sequence tracking
        /// </summary>
        public UInt16 DataSequence => BitConverter.ToUInt16(_buffer, 518);

        /// <summary>
        /// CRC16
        /// </summary>
        public UInt16 Crc16 => BitConverter.ToUInt16(_buffer, 520);

        /// <summary>
        /// Average of the elevation (in)
        /// </summary>
        public double AverageHeightIn
        {
            get
            {
                // This divides by 168, and dropouts count at +100 mm (in inches). Each call
                // decodes the packet twice, once for the elevations and once for NumberOfSamples.
                double average = 0;
                foreach (var laserPoint in LaserPointElevationIn)
                    average += laserPoint;
                return average / NumberOfSamples;
            }
        }
    }
}
