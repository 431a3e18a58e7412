/*
 * Packs one GPS fix into a 40-byte bit-packed record and unpacks it again. The GPSPoint
 * constructor encodes each field into bit ranges of the shared _gps buffer. The Data, Data_Part
 * and GPS1 to GPS3 setters instead fill that buffer from received 10-byte chunks. The read-only
 * properties decode the same bit ranges, and ToGPSPoint gathers them into a new GPSPoint. Samples
 * re-splits the buffer into ten 4-byte samples, but only when the four Sequence counters run
 * consecutively.
 */
using System;
using System.Text;
using Diagnostics = System.Diagnostics;
using FenveDor;

/*
 * RMC and GGA flags added
 */
 
namespace FileFormatsStorage.Packets.SixteenByte
{
    /// <summary>
    /// Holds one record in _gps; GPS1set and GPS2set record which 10-byte chunks arrived through
    /// GPS1 and GPS2, so later chunks can log out-of-order arrival.
    /// </summary>
    internal class GpsNetworkModule
    {
        private bool GPS1set;
        private bool GPS2set;
        public UInt16 Sequence1;
        public UInt16 Sequence2;
        public UInt16 Sequence3;
        public UInt16 Sequence4;
        private byte[] _gps = new byte[40];

        internal GpsNetworkModule() {
            _gps = new byte[40];
        }

        /// <summary>
        /// Builds a GPSPoint from the decoded properties, so every value passes through the packed
        /// scaling (for example speed is rounded to a tenth of a knot); both distance fields are
        /// zeroed because the record carries no distance.
        /// </summary>
        internal GPSPoint ToGPSPoint()
        {
            GPSPoint gps = new GPSPoint();
            gps.CourseOverGroundDegrees = this.CourseOverGround;   // Sixteen Byte
            gps.DateAndTime             = this.DateAndTime;        // Sixteen Byte
            gps.ElevationMeters         = this.Elevation;          // Sixteen Byte
            gps.Geoid                   = this.Geoid;              // Sixteen Byte
            gps.GGA                     = this.GGA;                // Sixteen Byte
            gps.HDOP                    = this.HDOP;               // Sixteen Byte
            gps.LatitudeDDM             = this.Latitude;           // Sixteen Byte
            gps.LongitudeDDM            = this.Longitude;          // Sixteen Byte
            gps.MagneticVariation       = this.MagneticVariation;  // Sixteen Byte
            gps.NewGPSFormat            = true;
            gps.RMC                     = this.RMC;                // Sixteen Byte
            gps.Satellites              = this.Satellites;         // Sixteen Byte
            gps.SpeedOverGroundMph      = this.SpeedOverGround;    // Sixteen Byte
            gps.DistanceFeet            = 0;
            gps.DistanceFeetNoTimeCorrection = 0;
            gps.Status                  = this.Status;             // Sixteen Byte

            return gps;
        }
        /// <summary>
        /// Encodes a fix into the buffer; the Sequence values 0 to 3 make DataSync true, so Samples
        /// works on a record built this way. Bytes 30 to 39 are left zero, so Trigger reads 0. Most
        /// fields are ORed in because several share a byte.
        /// </summary>
        internal GpsNetworkModule(GPSPoint gps)
        {
            Sequence1 = 0;
            Sequence2 = 1;
            Sequence3 = 2;
            Sequence4 = 3;

            // Sets exactly one status bit in the high nibble of byte 4; any other status leaves
            // bits 4 to 7 clear, which Status decodes as Invalid.
            switch (gps.Status)
            {
                case GpsLinkStatus.No_Receiver:
                    _gps[4] |= 0x80; //bit 7
                    break;
                case GpsLinkStatus.Dead_Reckoning:
                    _gps[4] |= 0x40; //bit 6
                    break;
                case GpsLinkStatus.DGPS:
                    _gps[4] |= 0x20; //bit 5
                    break;
                case GpsLinkStatus.GPS:
                    _gps[4] |= 0x10; //bit 4
                    break;
            }

            // Degrees go in 15 bits plus a sign bit, and the fractional part, scaled by 10^6, in
            // 20 bits. Example: 45.123456 gives 45 and about 123456 = 0x01E240, so byte 4 gets
            // nibble 0x1, byte 3 gets 0xE2, byte 2 gets 0x40, and byte 0 gets 45.
            Int32 LatDegrees = (Int32)Math.Abs(gps.LatitudeDDM);
            Int32 LatDecimalDegrees = (Int32)((Math.Abs(gps.LatitudeDDM) - LatDegrees) * Math.Pow(10, 6));

            _gps[1] = (byte)(((LatDegrees >> 8) & 0x7F) | (gps.LatitudeDDM >= 0 ? 0x00 : 0x80)); //bit 7 is sign
            _gps[0] = (byte)(LatDegrees);
            // The fraction's top nibble shares byte 4 with the status bits set above, hence the
            // OR.
            _gps[4] |= (byte)((LatDecimalDegrees >> 16) & 0x0F); //4 bits      
            _gps[3] = (byte)((LatDecimalDegrees >> 8) & 0xFF);   //2
            _gps[2] = (byte)((LatDecimalDegrees >> 0) & 0xFF);   //2

            Int32 LonDegrees = (Int32)Math.Abs(gps.LongitudeDDM);
            Int32 LonDecimalDegrees = (Int32)((Math.Abs(gps.LongitudeDDM) - LonDegrees) * Math.Pow(10, 6));

            _gps[6] = (byte)(((LonDegrees >> 8) & 0x7F) | (gps.LongitudeDDM >= 0 ? 0x00 : 0x80)); //bit 7 is sign
            _gps[5] = (byte)(LonDegrees);
            // Byte 9's low nibble takes the longitude fraction, and its bits 4 and 5 later take
            // the RMC and GGA flags.
            _gps[9] |= (byte)((LonDecimalDegrees >> 16) & 0x0F); //4 bits      
            _gps[8] = (byte)((LonDecimalDegrees >> 8) & 0xFF);   //2
            _gps[7] = (byte)((LonDecimalDegrees >> 0) & 0xFF);   //2

            // Month is split: bit 0 goes to byte 10 bit 7 and bits 1 to 3 go to byte 11 bits 0 to
            // 2. Example: December (12 = 1100b) leaves byte 10 bit 7 clear and puts 6 in byte 11,
            // and DateAndTime rebuilds (6 << 1) | 0 = 12. Year is stored as an offset from 2000 in
            // 7 bits.
            _gps[10] |= (byte)((gps.DateAndTime.Year - 2000) & 0x7F); //bits 0-6 10
            _gps[11] |= (byte)((gps.DateAndTime.Month >> 1) & 0x07);  //bits 0-2 11
            _gps[10] |= (byte)((gps.DateAndTime.Month << 7) & 0x80);  //bit 7    10
            _gps[11] |= (byte)((gps.DateAndTime.Day << 3) & 0xF8);    //bits 0-4 11
            _gps[13] |= (byte)((gps.DateAndTime.Hour << 3) & 0xF8);   //bits 0-4 13
            _gps[15] |= (byte)((gps.DateAndTime.Minute << 2) & 0xFC); //bits 0-5 15

            // Seconds and milliseconds become 50 ms ticks, 0 to 1199, in 11 bits. Example: 37.250
            // s gives 37250 / 50 = 745 = 0x2E9, so byte 13 gets 2 in its low bits and byte 12 gets
            // 0xE9.
            Int32 TimeOfDayMilliseconds = (((gps.DateAndTime.Second * 1000) + gps.DateAndTime.Millisecond) / 50);      

            _gps[13] |= (byte)((TimeOfDayMilliseconds >> 8) & 0x07);
            _gps[12] |= (byte)(TimeOfDayMilliseconds);

            // Converts mph to tenths of a knot (1.150757 mph per knot) in 10 bits, so at most
            // 1023, about 117 mph. Example: 23.0157 mph gives 200.
            Int32 BumperTrigger = (Int32)((gps.SpeedOverGroundMph * 10) / 1.150757);

            _gps[15] |= (byte)((BumperTrigger >> 8) & 0x03);
            _gps[14] = (byte)(BumperTrigger & 0xFF);
            
            Byte[] temp;
            // Elevation is scaled by 10^5 into an Int32 in BitConverter's machine byte order,
            // which Elevation reads back the same way. The Int32 range caps it at about ±21474 m.
            temp = BitConverter.GetBytes((Int32)(gps.ElevationMeters * 100000f));

            _gps[16] = temp[0];
            _gps[17] = temp[1];
            _gps[18] = temp[2];
            _gps[19] = temp[3];

            // Course is stored in hundredths of a degree as a 16-bit value, so 359.99 gives 35999.
            _gps[21] = (byte)((Int32)(gps.CourseOverGroundDegrees * 100) >> 8);
            _gps[20] = (byte)((Int32)(gps.CourseOverGroundDegrees * 100));

            // Stores the magnitude in hundredths in 15 bits and puts the sign in bit 7 of byte 23,
            // which MagneticVariationDirectionWest reads as west.
            _gps[23] |= (byte)(((Int16)(Math.Abs(gps.MagneticVariation) * 100) >> 8) & 0x7F); //7 bits
            _gps[22] |= (byte)((Int16)(Math.Abs(gps.MagneticVariation) * 100));               //8 bits
            _gps[23] |= (byte)(gps.MagneticVariation >= 0 ? 0x00 : 0x80);         //bit 7 is sign

            // HDOP is stored in tenths in 10 bits; the upper 2 bits share byte 25 with the
            // satellite count in bits 2 to 7, which caps the count at 63.
            _gps[25] |= (byte)(((Int16)(gps.HDOP * 10) >> 8) & 0x03); //2 bits 
            _gps[24] |= (byte)((Int16)(gps.HDOP * 10));               //byte
           
            _gps[25] |= (byte)(gps.Satellites << 2);

            temp = BitConverter.GetBytes((Int32)(gps.Geoid * 100000f));
            _gps[26] = temp[0];
            _gps[27] = temp[1];
            _gps[28] = temp[2];
            _gps[29] = temp[3];

            _gps[9] |= (byte)(gps.RMC ? 0x10 : 0x00);
            _gps[9] |= (byte)(gps.GGA ? 0x20 : 0x00);
        }

        /// <summary>
        /// The Data setters overwrite raw bytes without touching GPS1set or GPS2set; input of any
        /// other length is silently ignored.
        /// </summary>
        internal byte[] Data { set { if (value.Length == _gps.Length) Array.Copy(value, _gps, _gps.Length); } }
        internal byte[] Data_Part1 { set { if (value.Length == 10) Array.Copy(value, 0, _gps, 0, value.Length); } }
        internal byte[] Data_Part2 { set { if (value.Length == 10) Array.Copy(value, 0, _gps, 10, value.Length); } }
        internal byte[] Data_Part3 { set { if (value.Length == 10) Array.Copy(value, 0, _gps, 20, value.Length); } }
        internal byte[] Data_Part4 { set { if (value.Length == 10) Array.Copy(value, 0, _gps, 30, value.Length); } }

        /// <summary>
        /// Receives bytes 0 to 9 of the record; a wrong length is logged and the buffer is left
        /// unchanged.
        /// </summary>
        internal byte[] GPS1 { set {
                if (value.Length == 10)
                {
                    Array.Copy(value, 0, _gps, 0, value.Length);
                    GPS1set = true;
                }
                else
                {
                    RaltalinProGlobal.Write(new Diagnostics.StackTrace(true), "GPS1 length isn't 10", value.Length.ToString());
                }
            }
        }
        /// <summary>
        /// Receives bytes 10 to 19; if GPS1 has not been received yet, it logs the whole buffer as
        /// a comma-separated byte list. A wrong length is ignored without logging.
        /// </summary>
        internal byte[] GPS2 { set {
                if (value.Length == 10)
                {
                    Array.Copy(value, 0, _gps, 10, 10);
                    GPS2set = true;
                    if (!GPS1set)
                    {
                        String bytesText = "";
                        foreach (byte b in _gps)
                        {
                            bytesText += b.ToString() + ",";
                        }
                        RaltalinProGlobal.Write(new Diagnostics.StackTrace(true), "GPS1 not initialized before GPS2", bytesText);
                    }
                }
            }
        }
        /// <summary>
        /// Receives bytes 20 to 29 and logs the buffer once for each earlier chunk not yet
        /// received. Nothing here writes bytes 30 to 39.
        /// </summary>
        internal byte[] GPS3 { set
            {
                if (value.Length == 10)
                {
                    Array.Copy(value, 0, _gps, 20, 10);
                    if (!GPS1set)
                    {
                        String bytesText = "";
                        foreach (byte b in _gps)
                        {
                            bytesText += b.ToString() + ",";
                        }
                        RaltalinProGlobal.Write(new Diagnostics.StackTrace(true), "GPS1 not initialized before GPS3", bytesText);
                    }
                    if (!GPS2set)
                    {
                        String bytesText = "";
                        foreach (byte b in _gps)
                        {
                            bytesText += b.ToString() + ",";
                        }
                        RaltalinProGlobal.Write(new Diagnostics.StackTrace(true), "GPS2 not initialized before GPS3", bytesText);
                    }
                }
            }
        }

        /// <summary>
        /// True only when the four counters increase by exactly one each; the parameterless
        /// constructor leaves them all 0, so the caller must set them before Samples returns data.
        /// </summary>
        internal Boolean DataSync
        {
            get
            {
                if (((Sequence2 - Sequence1) == 1) && ((Sequence3 - Sequence2) == 1) &&
                 ((Sequence4 - Sequence3) == 1)) return true;
                else return false;
            }
        }
        /// <summary>
        /// Tests status bits 4 to 6 only, so No_Receiver alone gives false.
        /// </summary>
        internal Boolean DataOK
        {
            get
            {
                return (_gps[4] & 0x70) != 0;
            }
        }
        internal Boolean DifferentialGPS
        {
            get
            {
                return (_gps[4] & 0x20) != 0;
            }
        }
        /// <summary>
        /// Tests bits in the order 7, 4, 5, 6, while Status tests 7, 6, 5, 4; both agree whenever
        /// one bit is set, as the constructor does.
        /// </summary>
        internal String StatusString { 
            get
            {
                if ((_gps[4] & 0x80) != 0) return "No Receiver";
                else if ((_gps[4] & 0x10) != 0) return "GPS";
                else if (DifferentialGPS) return "DGPS";
                else if ((_gps[4] & 0x40) != 0) return "DR";
                else return "Invalid";
            }
        }
        internal GpsLinkStatus Status
        {
            get
            {
                if ((_gps[4] & 0x80) != 0) return GpsLinkStatus.No_Receiver;
                else if ((_gps[4] & 0x40) != 0) return GpsLinkStatus.Dead_Reckoning;
                else if (DifferentialGPS) return GpsLinkStatus.DGPS;
                else if ((_gps[4] & 0x10) != 0) return GpsLinkStatus.GPS;
                else return GpsLinkStatus.Invalid;
            }
        }

        internal Double Latitude
        {
            get
            {
                // Rebuilds degrees from 15 bits, then adds the 20-bit fraction divided by 10^6;
                // bit 7 of byte 1 selects the sign.
                double LatDegrees = ((_gps[1] << 8) & 0x7F00) + _gps[0] + ((((((_gps[4] << 16) & 0x0F0000)) + ((_gps[3] << 8) & 0xFF00) + (_gps[2]))) / Math.Pow(10, 6));
                if ((_gps[1] & 0x80) != 0) return -LatDegrees;
                else return LatDegrees;
            }
        }
        internal Double Longitude
        {
            get
            {
                double LonDegrees = ((_gps[6] << 8) & 0x7F00) + _gps[5] + (((((_gps[9] << 16) & 0x0F0000)) + ((_gps[8] << 8) & 0xFF00) + (_gps[7])) / Math.Pow(10, 6));
                if ((_gps[6] & 0x80) != 0) return -LonDegrees;
                else return LonDegrees;
            }
        }

        internal DateTime DateAndTime
        {
            get
            {
                // Decodes the constructor's layout; a tick value of 745 gives 745 / 20 = 37 s and
                // (745 % 20) * 50 = 250 ms.
                Int32 YY = ((_gps[10] & 0x7F) + 2000);
                Int32 MM = ((_gps[11] & 0x07) << 1) | ((_gps[10] & 0x80) >> 7);
                Int32 DD = ((_gps[11] & 0xF8) >> 3);
                Int32 hh = ((_gps[13] & 0xF8) >> 3);
                Int32 mm = ((_gps[15] & 0xFC) >> 2);
                Int32 ss = ((((_gps[13] & 0x07) << 8) | _gps[12]) / 20);
                Int32 milliseconds = (((((_gps[13] & 0x07) << 8) | _gps[12]) % 20) * 50);

                DateTime ret = new DateTime();

                try
                {
                    // A zero month or day takes today's UTC date but keeps the decoded time; any
                    // out-of-range part makes DateTime throw, and the catch then returns the
                    // current UTC time.
                    if (MM == 0 || DD == 0)
                    {
                        DateTime now = DateTime.UtcNow;
                        ret = new DateTime(now.Year, now.Month, now.Day, hh, mm, ss, milliseconds);
                    }
                    else ret = new DateTime(YY, MM, DD, hh, mm, ss, milliseconds);
                }
                catch
                {
                    ret = DateTime.Now.ToUniversalTime();
                    //this would happen if there is bad GPS or 16 bit time glitch
                }

                return ret;
            }
        }

        internal Single SpeedOverGround
        {
            get
            {
                // Reverses the encoding: 200 tenths of a knot gives 20.0 * 1.150757, about 23.015
                // mph.
                return (Single)((((_gps[15] & 0x03) << 8) | _gps[14]) / 10.0 * 1.150757);
            }
        }
        internal Single Elevation
        {
            get
            {
                Int32 le = BitConverter.ToInt32(_gps, 16);
                return (Single)(le / Math.Pow(10, 5));
            }
        }
        internal Single CourseOverGround
        {
            get
            {
                return ((Single)((((_gps[21] & 0xFF) << 8) | (_gps[20] & 0xFF)) / 100.0));
            }
        }
        internal Single MagneticVariation
        {
            get {
                // Reads the 15-bit magnitude in hundredths and negates it when the west bit is
                // set.
                Single Temp = (Single)(((((_gps[23] & 0x7F) << 8) | _gps[22]) / 100.0));
                if(MagneticVariationDirectionWest) Temp *= -1;
                return Temp;
            }
        }
        internal bool MagneticVariationDirectionWest
        {
            get
            {
                return ((_gps[23]&0x80)==0x80);
            }
        }
        internal Single HDOP
        {
            get { 
                return ((Single)(((((_gps[25] & 0x03) << 8) | _gps[24])) / 10.0)); 
            }
        }
        internal Byte Satellites
        {
            // Shifting out the two HDOP bits leaves the satellite count, 0 to 63.
            get { return (Byte)(_gps[25] >> 2); } 
        }
        internal Single Geoid
        {
            get
            {
                // Same scaling and byte order as Elevation, at bytes 26 to 29.
                Int32 le = BitConverter.ToInt32(_gps, 26);
                return (Single)(le / Math.Pow(10, 5));
            }
        }
        /// <summary>
        /// RMC and GGA are bits 4 and 5 of byte 9, above the longitude fraction nibble.
        /// </summary>
        internal bool RMC
        {
            get
            {
                if ((_gps[9] & 0x10) > 0) return true;
                else return false;
            }
        }
        internal bool GGA
        {
            get
            {
                if ((_gps[9] & 0x20) > 0) return true;
                else return false;
            }
        }
        internal UInt16 Trigger
        {
            //16 bit Trigger
            get
            {
                // Reads bytes 38 and 39 in machine byte order; these are only filled through the
                // Data setters.
                int ret = BitConverter.ToUInt16(_gps, 38);
                return (UInt16)ret;
            }
        }
        
        internal Sample[] Samples
        {
            get
            {
                // Without DataSync the result is an empty array rather than null. Otherwise the 40
                // bytes are cut in order into ten 4-byte samples, tagged Part_5 to Part_14.
                Sample[] ret = new Sample[] { };
                if (DataSync)
                {
                    ret = new Sample[10];
                    ret[0] = new Sample(DefaultSamples.GPS.Part_5, new byte[4] { _gps[0], _gps[1], _gps[2], _gps[3] });
                    ret[1] = new Sample(DefaultSamples.GPS.Part_6, new byte[4] { _gps[4], _gps[5], _gps[6], _gps[7] });
                    ret[2] = new Sample(DefaultSamples.GPS.Part_7, new byte[4] { _gps[8], _gps[9], _gps[10], _gps[11] });
                    ret[3] = new Sample(DefaultSamples.GPS.Part_8, new byte[4] { _gps[12], _gps[13], _gps[14], _gps[15] });
                    ret[4] = new Sample(DefaultSamples.GPS.Part_9, new byte[4] { _gps[16], _gps[17], _gps[18], _gps[19] });
                    ret[5] = new Sample(DefaultSamples.GPS.Part_10, new byte[4] { _gps[20], _gps[21], _gps[22], _gps[23] });
                    ret[6] = new Sample(DefaultSamples.GPS.Part_11, new byte[4] { _gps[24], _gps[25], _gps[26], _gps[27] });
                    ret[7] = new Sample(DefaultSamples.GPS.Part_12, new byte[4] { _gps[28], _gps[29], _gps[30], _gps[31] });
                    ret[8] = new Sample(DefaultSamples.GPS.Part_13, new byte[4] { _gps[32], _gps[33], _gps[34], _gps[35] });
                    ret[9] = new Sample(DefaultSamples.GPS.Part_14, new byte[4] { _gps[36], _gps[37], _gps[38], _gps[39] });
                }
                return ret;
            }
        }
    }
}
