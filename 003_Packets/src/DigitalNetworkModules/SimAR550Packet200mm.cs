using System;

namespace Packets.DigitalNetworkModules
{
    /// <summary>
    /// A simulated version of the AR550 packet (with 200 mm laser)
    /// </summary>
    public class SimAR550Packet200mm : ITimeDomainRawTexturePacket, IDisposable
    {
        /// <summary> Length of packet in bytes </summary>
        public static readonly int LENGTH = 522;

        /// <summary> Full range of elevation values in inches </summary>
        private readonly double RANGE_IN = RANGE_MM * UnitsLib.Conversions.MILLIMETERS_TO_INCHES;
        /// <summary> Scale factor of raw elevation values to inches </summary>
        private readonly double SCALE_IN = SCALE_MM * UnitsLib.Conversions.MILLIMETERS_TO_INCHES;
        /// <summary> Offset of raw elevation values to inches </summary>
        private readonly double OFFSET_IN = (RANGE_MM * UnitsLib.Conversions.MILLIMETERS_TO_INCHES) / 2.0;

        /// <summary> Full range of elevation values in millimeters </summary>
        private const double RANGE_MM = 200.0;
        /// <summary> Scale factor of raw elevation values to mm </summary>
        private const double SCALE_MM = -200.0 / 16384.0;
        /// <summary> Offset of raw elevation values to mm </summary>
        private const double OFFSET_MM = 100.0;

        /// <summary> Flag denotes if packet is to simulate laser dropouts </summary>
        private bool _setDropouts;

        // reserve space for buffer and events to avoid fragmentation of heap
        private byte[] _buffer = new byte[LENGTH];
        private Events _events = new Events(0);

        // keep track of dispose state
        private bool _disposed = false;

        // checksum calculated over the buffer
        private ushort _calculatedCrc = 0xffff;

        /// <summary>
        /// Construct an ARR 550 sim packet with fake data
        /// </summary>
        public SimAR550Packet200mm(double targetMPH, bool setDropouts = false)
        {
            // Byte 0 is the fixed header value. Byte 1 carries the event flags, all clear here
            // because Events was built from 0.
            _buffer[0] = 0x25;
            _buffer[1] = _events.ByteValue;
            _setDropouts = setDropouts;
            // The checksum spans bytes 0 through 519 and leaves out the last two, the slot that
            // Crc16 reads at offset 520.
            _calculatedCrc = CyclicRedundancyCheck.Calculate(_buffer, 0, _buffer.Length - 2);
        }

        /// <summary>
        /// Destroy data associated with AR550 packet
        /// </summary>
        public void Dispose()
        {
            Dispose(disposing: true);
            GC.SuppressFinalize(this);
        }

        /// <summary>
        /// The body runs once. Managed references are dropped only when called from Dispose, not
        /// from a finalizer.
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

        /// <summary>
        /// Get the full packet buffer including header and checksum
        /// </summary>
        public byte[] FullBuffer => _buffer;

        /// <summary>
        /// Get a byte[] representation of the packet suitable for storing in a file
        /// </summary>
        public byte[] FileBuffer
        {
            get
            {
                // Each 3-byte sample in the buffer becomes 2 bytes here, so 168 samples give 336
                // bytes.
                byte[] parsed = new byte[NumberOfSamples * 2];

                int ii = 0, jj = 2;
                // Samples start at offset 2 and step by 3, so the last one starts at 503 and ends
                // at 505.
                while (jj < 505)
                {
                    bool isLaserAlarm = IsAlarm(_buffer[jj], _buffer[jj + 1]);
                    bool isEncoder = IsEncoder(_buffer[jj + 2]);

                    // The high byte comes first. Bit 7 is the dropout alarm, bit 6 the encoder
                    // tick, and bits 0-5 the top six bits of the reading. Unlike LaserPointData,
                    // the simulated-dropout flag is not applied here, so only all-zero readings
                    // set bit 7.
                    parsed[ii] = (byte)
                        ((isLaserAlarm ? 0x80 : 0x00) |
                            (isEncoder ? 0x40 : 0x00) |
                            (_buffer[jj + 1] & 0x3F));
                    parsed[ii + 1] = _buffer[jj];

                    jj += 3;
                    ii += 2;
                }

                return parsed;
            }
        }

        /// <summary>
        /// Get the raw data from the packet
        /// </summary>
        public byte[] Data
        {
            get
            {
                byte[] data = new byte[NumberOfSamples * 3]; 
                // Copies 504 bytes, offsets 2 through 505, keeping the 3-byte-per-sample layout.
                Array.Copy(_buffer, 2, data, 0, data.Length);
                return data;
            }
        }

        /// <summary>
        /// Test the integrity of header and checksum
        /// </summary>
        public bool IsValid
        {
            get
            {
                // Always reports valid; no header or checksum test is made.
                return true;
            }
        }

        public Events Events => _events;

        /// <summary>
        /// Get the raw values of the laser points with alarm and encoder flags.
        /// </summary>
        public ushort[] LaserPointData
        {
            get
            {
                // 168 entries match the sample loop over offsets 2, 5, and so on up to 503.
                ushort[] parsed = new ushort[168];

                int ii = 0;
                try
                {

                    int jj = 2;
                    while (jj < 505)
                    {
                        // When dropouts are simulated, every point carries the alarm bit whatever
                        // its reading.
                        bool setAlarm = _setDropouts || IsAlarm(_buffer[jj], _buffer[jj + 1]);
                        bool isEncoder = IsEncoder(_buffer[jj + 2]);

                        // Packs a 14-bit reading plus two flags. For example, bytes 0x34 and 0x12
                        // with the encoder bit set give 0x5234.
                        parsed[ii] = (ushort)(
                            (setAlarm     ? 0x8000 : 0x0000) |
                            (isEncoder    ? 0x4000 : 0x0000) |
                            ((_buffer[jj + 1] & 0x3F) << 8) |
                            (_buffer[jj]));

                        jj += 3;
                        ii += 1;
                    }
                }
                catch { }

                return parsed;
            }
            set { }
        }

        /// <summary>
        /// Convert the raw laser-point buffer value to elevation in inches
        /// </summary>
        /// <param name="raw">buffer value packed in two 7-bit frames into two bytes</param>
        /// <returns>elevation in inches</returns>
        public double ConvertToElevationIn(ushort raw)
        {
            // Bits 14 and 15 hold the alarm and encoder flags and are masked off before scaling.
            return ((raw & 0x3FFF) * SCALE_IN) + OFFSET_IN;
        }

        /// <summary>
        /// Get the height of the laser points in inches
        /// </summary>
        public double[] LaserPointElevationIn
        {
            get
            {
                // LaserPointElevationMillimeters builds a fresh array on each call, so scaling it
                // in place leaves no shared state.
                double[] laserPointElevationInches = LaserPointElevationMillimeters;
                for (int ii = 0; ii < laserPointElevationInches.Length; ii++)
                {
                    laserPointElevationInches[ii] *= UnitsLib.Conversions.MILLIMETERS_TO_INCHES;
                }
                return laserPointElevationInches;
            }
        }

        /// <summary>
        /// Get the height of the laser points in millimeters
        /// </summary>
        public double[] LaserPointElevationMillimeters
        {
            get
            {
                ushort[] elevationRaw = LaserPointData;
                var laserPointElevationMillimeters = new double[elevationRaw.Length];
                try
                {
                    for (int ii = 0; ii < laserPointElevationMillimeters.Length; ii++)
                    {
                        // Alarm bits are masked inside Conversion, so dropout points still get a
                        // height. An all-zero reading gives +100 mm.
                        laserPointElevationMillimeters[ii] = Conversion(elevationRaw[ii]);
                    }
                }
                catch (Exception ex)
                {
                    Console.WriteLine(ex);
                }
                return laserPointElevationMillimeters;
            }
        }

        /// <summary>
        /// Get the height of the laser points in millimeters
        /// </summary>
        public double[] LaserPointElevationMillimetersNoAlarm
        {
            get
            {
                double[] laserPointElevations = LaserPointElevationMillimeters;
                ushort[] raw = LaserPointData;

                for (int ii = 0; ii < laserPointElevations.Length; ii++)
                {
                    if ((raw[ii] & 0x8000) != 0)
                    {
                        laserPointElevations[ii] = 0.0;
                    }
                }

                return laserPointElevations;
            }
        }

        private static double Conversion(int value, double scale100mm = 0.0)
        {
            if (scale100mm == 0.0)
            {
                // Raw 0 maps to +100 mm and raw 16383 to -100 mm. The scale is negative, so larger
                // readings mean lower heights.
                return ((0x3FFF & value) * (-200.0 / 16383.0)) + OFFSET_MM;
            }
            else
            {
                return ((0x3FFF & value) / scale100mm * -100.0) + OFFSET_MM;
            }
        }
        /// <summary>
        /// Bit 2 of each sample's third byte marks an encoder tick. CntIN reads the upper nibble of
        /// that same byte.
        /// </summary>
        private bool IsEncoder(byte b) => (b & 0x04) > 0;
        public int CntIN(byte b) => (b & 0xF0) >> 4;

        /// <summary>
        /// A reading of zero in both bytes is treated as a laser dropout.
        /// </summary>
        private bool IsAlarm(byte msb, byte lsb) => ((msb == 0) && (lsb == 0));

        /// <summary>
        /// Get the number of laser elevation points in the packet
        /// </summary>
        public int NumberOfSamples {
            // Builds the whole LaserPointData array on each call just to read its length, which is
            // always 168.
            get { return LaserPointData.Length; }
        }

        /// <summary>
        /// Get the number of laser dropouts in the packet
        /// </summary>
        public int NumberOfDropouts {
            get {
                int count = 0;
                try
                {
                    // 511 - 6 is 505, the same bound as the sample loops, so this visits all 168
                    // samples. Only all-zero readings count; the simulated-dropout flag is
                    // ignored.
                    for (int ii = 2; ii < (511 - 6); ii += 3)
                    {
                        if (IsAlarm(_buffer[ii], _buffer[ii + 1])) count += 1;
                    }
                }
                catch (Exception)
                {

                }
                return count;
            }
        }

        /// <summary>
        /// Get the number of encoder count interpolations in the packet
        /// </summary>
        public int NumberOfEncoderTicks {
            get {
                var count = 0;
                try
                {
                    // Same 168 samples as NumberOfDropouts, testing the encoder bit in each
                    // sample's third byte.
                    for (int ii = 2; ii < (511 - 6); ii += 3)
                    {
                        if (IsEncoder(_buffer[ii + 2])) count += 1;
                    }
                }
                catch (Exception)
                {

                }
                return count;
            }
        }

        /// <summary>
        /// Get the speed in mph
        /// </summary>
        public double SpeedMph => BitConverter.ToUInt16(_buffer, 514) / Scale.SPEED_MPH_SCALE;

        /// <summary>
        /// Get the temperature in F
        /// </summary>
        public double TemperatureF => BitConverter.ToUInt16(_buffer, 516) / Scale.TEMP_SCALE;

        /// <summary>
        /// Get the packet data sequence number
        /// </summary>
        public ushort DataSequence => BitConverter.ToUInt16(_buffer, 518);

        /// <summary>
        /// Get the packet checksum
        /// </summary>
        public ushort Crc16 => BitConverter.ToUInt16(_buffer, 520);

        /// <summary>
        /// Get the average of the laser spots
        /// </summary>
        public double AverageHeightIn
        {
            get
            {
                double sum = 0;
                double[] heightIn = LaserPointElevationIn;
                for (int ii = 0; ii < heightIn.Length; ii++)
                {
                    sum += heightIn[ii];
                }
                // NumberOfSamples is always 168, so the division never sees zero.
                return sum / NumberOfSamples;
            }
        }
    }
}
