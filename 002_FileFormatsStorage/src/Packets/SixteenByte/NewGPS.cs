/*
 * Packs one GPS fix into a 30-byte bit-packed buffer and decodes it again. The buffer is filled as
 * three 10-byte chunks through GPS1, GPS2 and GPS3, as a whole through Data, or from a GPSPoint by
 * the second constructor. The read-only properties decode fields from that buffer, and ToGPSPoint
 * collects them. Samples splits the buffer into ten 4-byte samples with the trigger count, but
 * only when the three sequence numbers run consecutively.
 */
using System;
using System.Text;
using FenveDor;

namespace FileFormatsStorage.Packets.SixteenByte
{
    class NewGPS
    {
        /// <summary>
        /// Byte layout: 0-4 latitude, with the status flags in the high nibble of 4; 5-9 longitude,
        /// with the RMC and GGA flags in bits 4 and 5 of 9; 10-15 date, time and speed; 16-19
        /// elevation; 20-21 course; 22-23 magnetic variation; 24-25 HDOP and satellites; 26-29
        /// geoid.
        /// </summary>
        byte[] _gps = new byte[30];        
        private bool GPS1set = false;
        private bool GPS2set = false;
        /// <summary>
        /// DataSync needs each of these to be one more than the one before. The parameterless
        /// constructor leaves all three at 0, so they must be set before Samples returns anything.
        /// </summary>
        public UInt16 sequence1 = 0;
        public UInt16 sequence2;
        public UInt16 sequence3;

        internal NewGPS()
        {
            _gps = new byte[30];
            
        }

        internal FenveDor.GPSPoint ToGPSPoint()
        {
            return new GPSPoint()
            {
                CourseOverGroundDegrees = this.CourseOverGround,
                DateAndTime = this.DateAndTime,
                ElevationMeters = this.Elevation,
                Geoid = this.Geoid,
                GGA = this.GGA,
                HDOP = this.HDOP,
                LatitudeDDM = this.Latitude,
                LongitudeDDM = this.Longitude,
                MagneticVariation = this.MagneticVariation,
                NewGPSFormat = true,
                RMC = this.RMC,
                Satellites = this.Satellites,
                SpeedOverGroundMph = this.SpeedOverGround,
                DistanceFeet = 0,
                DistanceFeetNoTimeCorrection = 0,
                Status = this.Status,
                TriggerSequence = this.Trigger
            };
        }

        /// <summary>
        /// Used for converting GPS points into New GPS Format
        /// </summary>
        /// <param name="gps"></param>
        internal NewGPS(GPSPoint gps)
        {
            sequence1 = 0;
            sequence2 = 1;
            sequence3 = 2;

            // parse status
            switch (gps.Status)
            {
                // One bit of byte 4's high nibble marks the status; Invalid and any other status
                // set no bit.
                case GpsLinkStatus.No_Receiver:
                    _gps[4] |= (byte)(1 << 7);
                    break;
                case GpsLinkStatus.Dead_Reckoning:
                    _gps[4] |= (byte)(1 << 6);
                    break;
                case GpsLinkStatus.DGPS:
                    _gps[4] |= (byte)(1 << 5);
                    break;
                case GpsLinkStatus.GPS:
                    _gps[4] |= (byte)(1 << 4);
                    break;
            }

            // latitude
            int latDigits = (int)Math.Abs(gps.LatitudeDDM);
            // The whole part takes 15 bits, with the sign in bit 7 of byte 1, and the fraction
            // times 1,000,000 takes 20 bits. Example: -12.5 gives byte 0 = 12 and byte 1 = 0x80;
            // the fraction 500000 = 0x7A120 gives byte 4 = 7, byte 3 = 0xA1 and byte 2 = 0x20.
            // Latitude decodes these bytes back to -12.5.
            int latRemainder = (int)((Math.Abs(gps.LatitudeDDM) - latDigits) * 1000000);
            _gps[1] = (byte)(((latDigits >> 8) & 127) | (gps.LatitudeDDM >= 0 ? 0 : (1 << 7)));
            _gps[0] = (byte)(latDigits);
            
            _gps[4] |= (byte)((latRemainder >> 16) & 15);
            _gps[3] = (byte)(latRemainder >> 8);
            _gps[2] = (byte)(latRemainder);

            // longitude
            int lonDigits = (int)Math.Abs(gps.LongitudeDDM);
            // Same scheme as latitude, except that the top fraction bits share byte 9 with the RMC
            // and GGA flags.
            int lonRemainder = (int)((Math.Abs(gps.LongitudeDDM) - lonDigits) * 1000000);
            _gps[6] = (byte)(((lonDigits >> 8) & 127) | (gps.LongitudeDDM >= 0 ? 0 : (1 << 7)));
            _gps[5] = (byte)(lonDigits);

            _gps[9] |= (byte)((lonRemainder >> 16) & 15);
            _gps[8] = (byte)(lonRemainder >> 8);
            _gps[7] = (byte)(lonRemainder);

            // date/time
            _gps[10] |= (byte)((gps.DateAndTime.Year - 2000) & 127);
            // The year is an offset from 2000 in 7 bits, and the month is split across two bytes.
            // For month 11 (binary 1011), bit 0 goes to bit 7 of byte 10 and 11>>1 = 5 to the low
            // bits of byte 11; DateAndTime rebuilds (5<<1)|1 = 11.
            _gps[11] |= (byte)((gps.DateAndTime.Month >> 1) & 7);
            _gps[10] |= (byte)((gps.DateAndTime.Month << 7) & (1 << 7));
            _gps[11] |= (byte)((gps.DateAndTime.Day << 3) & 248);
            _gps[13] |= (byte)((gps.DateAndTime.Hour << 3) & 248);
            _gps[15] |= (byte)((gps.DateAndTime.Minute << 2) & 252);
            // Seconds and milliseconds form one 11-bit count of 50 ms steps. For example, 37.250 s
            // gives 37*20 + 5 = 745 (0x2E9), so byte 12 = 0xE9 and the low bits of byte 13 = 2.
            // Hour fills the top five bits of byte 13, and minute the top six bits of byte 15.
            int seconds = gps.DateAndTime.Second * 20 + gps.DateAndTime.Millisecond/50;
            _gps[13] |= (byte)((seconds >> 8) & 7);
            _gps[12] = (byte)seconds;

            // speed
            int speed = (int)(gps.SpeedOverGroundMph * 10 / 1.150757);
            // Speed is stored as tenths of knots in 10 bits, so 11.50757 mph becomes 100; a value
            // above 1023 loses its high bits.
            _gps[15] |= (byte)((speed >> 8) & 3);
            _gps[14] = (byte)(speed & 255);

            // elevation            
            byte[] elevation = BitConverter.GetBytes((int)(gps.ElevationMeters * 100000));
            // Stored as an Int32 in the same BitConverter order that Elevation reads, which limits
            // the value to about ±21474 m.
            _gps[16] = elevation[0];
            _gps[17] = elevation[1];
            _gps[18] = elevation[2];
            _gps[19] = elevation[3];

            // heading            
            _gps[21] = (byte)((int)(gps.CourseOverGroundDegrees * 100) >> 8);
            // Hundredths of a degree in 16 bits, e.g. 359.99 becomes 35999.
            _gps[20] = (byte)((int)(gps.CourseOverGroundDegrees * 100));

            // magnetic variation            
            _gps[23] |= (byte)(((int)(Math.Abs(gps.MagneticVariation) * 100) >> 8) & 127);
            // Hundredths in 15 bits, with bit 7 of byte 23 marking a negative value, which
            // MagneticVariationDirectionWest reports.
            _gps[22] |= (byte)((int)(Math.Abs(gps.MagneticVariation) * 100));
            _gps[23] |= (byte)(gps.MagneticVariation < 0 ? (1 << 7) : 0);

            // HDOP            
            _gps[25] |= (byte)(((int)(gps.HDOP * 10) >> 8) & 3);
            // Tenths in 10 bits. The satellite count takes the upper six bits of byte 25, so it
            // holds at most 63.
            _gps[24] |= (byte)(((int)(gps.HDOP * 10)));

            // Satellites Viewed            
            _gps[25] |= (byte)(gps.Satellites << 2);

            // Altitude (Geoid)            
            byte[] geoid = BitConverter.GetBytes((int)(gps.Geoid * 100000));
            _gps[26] = geoid[0];
            _gps[27] = geoid[1];
            _gps[28] = geoid[2];
            _gps[29] = geoid[3];
            
            // RMC and GGA            
            
            _gps[9] |= (byte)(gps.RMC ? (1 << 4) : 0 );
            _gps[9] |= (byte)(gps.GGA ? (1 << 5) : 0);
        }

        /// <summary>
        /// Replaces the buffer only when exactly 30 bytes are given; any other length is ignored
        /// and nothing is logged.
        /// </summary>
        internal byte[] Data
        {
            set {
                
                if (value.Length == _gps.Length)
                    Array.Copy(value, _gps, _gps.Length);
            }
        }

        /// <summary>
        /// A 10-byte chunk fills bytes 0-9 and is recorded as received; any other length is logged
        /// and ignored.
        /// </summary>
        internal byte[] GPS1
        {
            set {
                if (value.Length == 10)
                {
                    Array.Copy(value, 0, _gps, 0, value.Length);
                    GPS1set = true;
                }
                else {
                    RaltalinProGlobal.Write(new System.Diagnostics.StackTrace(true), "GPS1 length isn't 10", value.Length.ToString());
                }
            }
        }

        /// <summary>
        /// Fills bytes 10-19; a wrong length is ignored silently. If GPS1 has not been set, the
        /// whole buffer is logged as comma-separated values, but the chunk is kept.
        /// </summary>
        internal byte[] GPS2
        {
            set {
                if (value.Length == 10)
                {
                    Array.Copy(value, 0, _gps, 10, 10);
                    GPS2set = true;
                    if (!GPS1set)
                    {
                        string values = "";
                        foreach (byte b in _gps)
                        {
                            values += b.ToString() + ",";
                        }

                        RaltalinProGlobal.Write(new System.Diagnostics.StackTrace(true), "GPS1 not initialized before GPS2", values);
                    }
                }
            }
        }

        /// <summary>
        /// Copies the third GPS chunk into _gps
        /// </summary>
        internal byte[] GPS3
        {
            set {
                if (value.Length == 10)
                {
                    Array.Copy(value, 0, _gps, 20, 10);
                }
            }
        }

        internal UInt32 Trigger{get;set;}
        
        /// <summary>
        /// Sanity check to determine if the GPS data is aligned
        /// </summary>
        internal bool DataSync
        {
            get
            {
                // UInt16 operands are promoted to int, so the difference cannot wrap around:
                // 65534, 65535, 0 gives -65535 for the second step and fails.
                return (sequence2 - sequence1 == 1) && (sequence3 - sequence2 == 1);
            }
        }

        internal bool DataOK
        {
            get
            {
                // (byte)7 << 4 is 0x70, so this is true when the GPS, DGPS or dead-reckoning bit
                // is set; the No Receiver bit alone does not count.
                return ((_gps[4] & (byte)7 << 4) != 0);
            }
        }

        internal bool DifferentialGPS
        {
            get
            {
                return ((_gps[4] & (byte)1 << 5) != 0);
            }
        }

        internal string StatusString
        {
            get
            {
                // Tests bits 7, 4, 5 and 6 in that order, so when several are set the first match
                // decides.
                if ((_gps[4] & (byte)1 << 7) != 0)
                    return "No Receiver";
                else if ((_gps[4] & (byte)1 << 4) != 0)
                    return "GPS";
                else if (DifferentialGPS)
                    return "DGPS";
                else if ((_gps[4] & (byte)1 << 6) != 0)
                    return "DR";
                else return "Invalid";
            }
        }

        internal GpsLinkStatus Status
        {
            get { 
                // Tests bits 7, 6, 5 and 4 in that order, so when several are set the first match
                // decides.
                if ((_gps[4] & 1 << 7) != 0)
                    return GpsLinkStatus.No_Receiver;
                else if ((_gps[4] & 1 << 6) != 0)
                    return GpsLinkStatus.Dead_Reckoning;
                else if (DifferentialGPS)
                    return GpsLinkStatus.DGPS;
                else if ((_gps[4] & 1 << 4) != 0)
                    return GpsLinkStatus.GPS;
                else 
                    return GpsLinkStatus.Invalid; }
        }

        internal double Latitude
        {
            get
            {
                double value = (((_gps[1] << 8) & (127 << 8)) +
                _gps[0] +
                (((_gps[4] << 16) & (15 << 16)) +
                ((_gps[3] << 8) & (255 << 8)) +
                _gps[2]) / 1000000.0);
                if ((_gps[1] & (1 << 7)) != 0)
                    return -value;
                else
                    return value;
            }
        }

        internal double Longitude
        {
            get
            {
                double value = (((_gps[6] << 8) & (127 << 8)) +
                _gps[5] +
                (((_gps[9] << 16) & (15 << 16)) +
                ((_gps[8] << 8) & (255 << 8)) +
                _gps[7]) / 1000000.0);
                if ((_gps[6] & (1 << 7)) != 0)
                    return -value;
                else
                    return value;
            }
        }

        internal DateTime DateAndTime
        {
            get
            {
                int year = (_gps[10] & 127) + 2000;
                int  month = ((_gps[11] & 7) << 1) | (_gps[10] & (1 << 7)) >> 7;
                int day = (_gps[11] & 248) >> 3;
                int hour = (_gps[13] & 248) >> 3;
                int min = (_gps[15] & 252) >> 2;
                int second = (((_gps[13] & 7) << 8) | _gps[12]) / 20;
                int millisecond = ((((_gps[13] & 7) << 8) | _gps[12]) % 20)*50;
                DateTime dt = new DateTime();
                try
                {
                    // A zero month or day takes today's UTC date with the stored time. Values the
                    // constructor rejects, such as second 60 or more or day 31 in a 30-day month,
                    // fall back to the current UTC time.
                    if (month == 0 || day == 0)
                    {
                        DateTime n = DateTime.UtcNow;
                        dt = new DateTime(n.Year, n.Month, n.Day, hour, min, second, millisecond);
                    }
                    else
                    {
                        dt = new DateTime(year, month, day, hour, min, second, millisecond);
                    }
                }
                catch
                {
                    dt = DateTime.Now.ToUniversalTime();
                }
                return dt;
            }
        }

        //tenths of knots, returned as miles per hour
        internal float SpeedOverGround
        {
            get { return (float)(((((_gps[15] & 3) << 8) | _gps[14]) / 10.0) * 1.150757); }
        }

        //meters, stored in hundred-thousandths
        internal float Elevation
        {
            get { return (float)(BitConverter.ToInt32(_gps,16) / 100000.0); }
        }

        internal float CourseOverGround
        {
            get { return (float)((UInt16)((_gps[21] << 8) | (_gps[20])) / 100.0); }
        }
        
        internal float MagneticVariation
        {
            get
            {
                float inVal = (float)((UInt16)(((_gps[23] & 127) << 8) | (_gps[22])) / 100.0);
                if (MagneticVariationDirectionWest)
                    inVal = -inVal;
                return inVal;
            }
        }

        internal bool MagneticVariationDirectionWest
        {
            get
            {
                return ((_gps[23] & (1 << 7)) == (1 << 7));
            }
        }


        /// <summary>
        /// Horizontal Dilution of Precision
        /// </summary>
        internal float HDOP
        {
            get { return (float)((UInt16)(((_gps[25] & 3) << 8) | (_gps[24])) / 10.0); }
        }


        internal byte Satellites
        {
            get { return (byte)(_gps[25] >> 2); }
        }

        /// <summary>
        /// Height of Geoid above MEAN Sea Level
        /// </summary>
        internal float Geoid
        {
            get { return (float)(BitConverter.ToInt32(_gps,26) / 100000.0); }
        }

        internal bool RMC
        {
            get
            {
                if ((_gps[9] & (1 << 4)) > 0)
                    return true;
                else
                    return false;
            }
        }

        internal bool GGA
        {
            get
            {
                if ((_gps[9] & (1 << 5)) > 0)
                    return true;
                else
                    return false;
            }
        }

        internal FenveDor.Sample[] Samples
        {
            get {
                // A buffer out of sync gives an empty array, not null.
                FenveDor.Sample[] _samp = new FenveDor.Sample[0];
                
                if (DataSync)
                {                    
                    _samp = new FenveDor.Sample[10];
                    // Bytes 0-29 go out four at a time, and the last chunk is padded with two
                    // zeros.
                    _samp[0] = new FenveDor.Sample(DefaultSamples.GPS.Part_5, new byte[] {_gps[0], _gps[1], _gps[2], _gps[3]});
                    _samp[1] = new FenveDor.Sample(DefaultSamples.GPS.Part_6, new byte[] {_gps[4], _gps[5], _gps[6], _gps[7]});
                    _samp[2] = new FenveDor.Sample(DefaultSamples.GPS.Part_7, new byte[] {_gps[8], _gps[9], _gps[10], _gps[11]});
                    _samp[3] = new FenveDor.Sample(DefaultSamples.GPS.Part_8, new byte[] {_gps[12], _gps[13], _gps[14], _gps[15]});
                    _samp[4] = new FenveDor.Sample(DefaultSamples.GPS.Part_9, new byte[] {_gps[16], _gps[17], _gps[18], _gps[19]});
                    _samp[5] = new FenveDor.Sample(DefaultSamples.GPS.Part_10, new byte[] {_gps[20], _gps[21], _gps[22], _gps[23]});
                    _samp[6] = new FenveDor.Sample(DefaultSamples.GPS.Part_11, new byte[] {_gps[24], _gps[25], _gps[26], _gps[27]});
                    _samp[7] = new FenveDor.Sample(DefaultSamples.GPS.Part_12, new byte[] {_gps[28], _gps[29], 0, 0});
                    _samp[8] = new FenveDor.Sample(DefaultSamples.GPS.Part_13, new byte[] { 0x55, 0x55, 0x55, 0x55});

                    // Only the low 16 bits of Trigger are kept, e.g. 70000 becomes 4464, in the
                    // last two bytes in BitConverter order.
                    byte[] valBytes = BitConverter.GetBytes((UInt16)Trigger);
                    _samp[9] = new FenveDor.Sample(DefaultSamples.GPS.Part_14, new byte[] {0, 0, valBytes[0], valBytes[1]});
                }

                return _samp;
            }
        }
    }
}
