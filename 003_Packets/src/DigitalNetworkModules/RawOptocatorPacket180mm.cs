using System;
using UnitsLib;

namespace Packets.DigitalNetworkModules
{
    /// <inheritdoc />
    public class RawOptocatorPacket180mm : ITimeDomainRawTexturePacket
    {
        private const double RANGE_MM = 180; //mm
        private const double SCALE_MM = 0.045; //mm
        private const double OFFSET_MM = 90;//mm

        private readonly double RANGE_IN = 180 * Conversions.MILLIMETERS_TO_INCHES;//in

        /// <summary>
        /// 1010 bytes in all. There are 2 header bytes, and byte 1 holds the event bits. Then come
        /// 500 two-byte samples at 2..1001, speed, temperature and sequence at 1002..1007, and the
        /// stored CRC at 1008..1009.
        /// </summary>
        public static readonly int LENGTH = 1000 + 10;
        
        private byte[] _buffer = new byte[LENGTH];
        private Events _events = new Events(0);
        private UInt16 _calculatedCrc = 0xFFFF;
        private bool _setDropouts;

        /// <summary>
        /// Constructor
        /// </summary>
        /// <param name="buffer"> Packet buffer</param>
        /// <param name="setDropouts">
        /// If true, SetDropouts sets all Optocator data (bits 0-15) to 1000 0000 0000 0000 (MSB-LSB).
        /// Default value is false
        /// </param>
        public RawOptocatorPacket180mm(byte[] buffer, bool setDropouts = false)
        {
            _setDropouts = setDropouts;
            // Only exactly 1010 bytes are taken. Any other length leaves the zeroed buffer,
            // Events(0) and a 0xFFFF CRC against a stored 0, so IsValid is false.
            if (buffer.Length == LENGTH)
            {
                Array.Copy(buffer, _buffer, buffer.Length);
                _events = new Events(buffer[1]);
                // The CRC covers bytes 0..1007, and the last two bytes hold the stored CRC.
                _calculatedCrc = CyclicRedundancyCheck.Calculate(_buffer, 0, _buffer.Length - 2);
            }
        }

        #region IDisposable implementation
        private bool _disposed = false;

        /// <summary>
        /// Only the Events reference is dropped, so Events returns null afterwards.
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
                // This copies the 1000 sample bytes unchanged, flags included. _setDropouts is not
                // applied.
                byte[] fileBuffer = new byte[1000];
                if (_buffer.Length == RawOptocatorPacket180mm.LENGTH)
                {
                    Array.Copy(_buffer, 2, fileBuffer, 0, fileBuffer.Length);
                }
                return fileBuffer;
            }
        }

        /// <summary>
        /// Laser Points Packet Data
        /// </summary>
        public byte[] Data
        {
            get
            {
                // These are the same 1000 bytes as FileBuffer, since NumberOfSamples is always
                // 500.
                byte[] buffer = new byte[NumberOfSamples * 2];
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
                // Samples are big-endian: byte i is the high byte. Bit 15 marks a dropout and bit
                // 14 an encoder tick. i runs from 2 to 1000, giving exactly 500 samples. For
                // example, bytes 0x41, 0x00 give 0x4100, an encoder tick with value 256.
                UInt16[] laserPointData = new UInt16[500];
                int j = 0;
                try
                {
                    for (int i = 2; i < _buffer.Length - 9; i += 2)
                    {
                        // With _setDropouts every sample gets bit 15 and so counts as a dropout.
                        // The other bits are kept.
                        laserPointData[j] = (UInt16)((_setDropouts ? 0x8000 : 0x0000) | (UInt16)(_buffer[i] << 8 | _buffer[i + 1]));
                        j += 1;
                    }
                }
                catch (Exception e) { System.Console.WriteLine(e); }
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
            // This uses the same conversion as the elevation arrays, converted to inches.
            return Conversion(raw) * Conversions.MILLIMETERS_TO_INCHES;
        }

        /// <summary>
        /// Laser Point Data; elevation (in)
        /// </summary>
        public double[] LaserPointElevationIn
        {
            get
            {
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
        { get { return LaserPointElevationMillimeters; } }

        /// <summary>
        /// Calculate laser point elevation from 32-bit raw value
        /// </summary>
        /// <param name="value"> Packet data </param>
        /// <returns></returns>
        private static double Conversion(int value, double scale100mm = 0.0)
        {
            // Bits 0-12 are kept and the flag bits dropped, at 0.045 mm per count with zero at
            // 2048 (2048 × 0.045 = 92.16). Raw 0 gives -92.16 mm and 4096 gives 92.16 mm.
            // scale100mm is ignored.
            return 0.0450000000000003 * (value & 0x1FFF) - 92.16000000000068;
        }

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
                    // This reads bit 15 of the decoded samples, so with _setDropouts it always
                    // returns 500.
                    foreach (UInt16 laserPoint in LaserPointData)
                    {
                        if ((laserPoint & 0x8000) == 0x8000)
                            nDropouts += 1;
                    }
                }
                catch (Exception e) { Console.WriteLine(e); }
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
                foreach (UInt16 laserPoint in LaserPointData)
                    if ((laserPoint & 0x4000) != 0)
                        nEncoderTicks += 1;
                return nEncoderTicks;
            }
        }

        /// <summary>
        /// Speed in mile per hour
        /// </summary>
        public double SpeedMph => BitConverter.ToUInt16(_buffer, 1002) / Scale.SPEED_MPH_SCALE;

        /// <summary>
        /// Temperature in Fahrenheit
        /// </summary>
        public double TemperatureF => BitConverter.ToUInt16(_buffer, 1004) / Scale.TEMP_SCALE;

        /// <summary>
        /// Data sequence tracking
        /// </summary>
        public UInt16 DataSequence => BitConverter.ToUInt16(_buffer, 1006);

        /// <summary>
        /// CRC16
        /// </summary>
        public UInt16 Crc16 => BitConverter.ToUInt16(_buffer, 1008);

        /// <summary>
        /// Average of the elevation (in)
        /// </summary>
        public double AverageHeightIn
        {
            get
            {
                // This divides by 500, and dropout samples count at their converted elevation.
                // Each call decodes the packet twice.
                double average = 0;
                foreach (var laserPoint in LaserPointElevationIn)
                    average += laserPoint;
                return average / NumberOfSamples;
            }
        }
    }
}
