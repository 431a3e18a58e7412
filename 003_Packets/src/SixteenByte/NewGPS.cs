/*
 * Holds a 30-byte GPS record, which arrives as three 10-byte chunks (GPS1, GPS2, GPS3), all at
 * once through Data, or by packing a GPSPoint in the second constructor. The getters unpack
 * position, date down to twentieths of a second, speed, elevation, course, magnetic variation,
 * HDOP, satellite count, geoid and status bits, and ToGPSPoint collects them. Samples splits the
 * buffer, a fixed word and the trigger count into ten samples, but only when the three sequence
 * numbers run consecutively.
 */
using System;
using System.Text;
using FenveDor;


namespace Packets.SixteenByte
{
    public class NewGPS
    {
        private bool GPS1set;
        private bool GPS2set;

        public NewGPS()
        {
            // Replaces the array made by the field initializer with a fresh 30-byte one. The
            // GPSPoint constructor relies on the initializer alone.
            _gps = new byte[30];
        }

        public GPSPoint ToGPSPoint()
        {
            // The distance fields are always zero here, and TriggerSequence carries Trigger.
            return new GPSPoint { CourseOverGroundDegrees = CourseOverGround, DateAndTime = DateAndTime, ElevationMeters = Elevation, Geoid = Geoid, GGA = GGA, HDOP = HDOP, LatitudeDDM = Latitude, LongitudeDDM = Longitude, MagneticVariation = MagneticVariation, NewGPSFormat = true, RMC = RMC, Satellites = Satellites, SpeedOverGroundMph = SpeedOverGround, DistanceFeet = 0, DistanceFeetNoTimeCorrection = 0, Status = Status, TriggerSequence = this.Trigger };
        }

        public NewGPS(GPSPoint gps)
        {
            // Sequence numbers 0, 1 and 2 make DataSync true, so a packed point yields Samples.
            sequence1 = 0; sequence2 = 1; sequence3 = 2;
            
            // Status is one flag in the high nibble of byte 4: 0x80 no receiver, 0x40 dead
            // reckoning, 0x20 DGPS, 0x10 GPS. Any other status leaves that nibble clear, which
            // decodes as Invalid. The low nibble stays free for the latitude fraction.
            switch (gps.Status) 
            {
                case GpsLinkStatus.No_Receiver:
                    _gps[4] |= (128);
                    break;
                case GpsLinkStatus.Dead_Reckoning:
                    _gps[4] |= (64);
                    break;
                case GpsLinkStatus.DGPS:
                    _gps[4] |= (32);
                    break;
                case GpsLinkStatus.GPS:
                    _gps[4] |= (16);
                    break;
            }
            int LatDeg = (int)Math.Abs(gps.LatitudeDDM);
            // Degrees take 15 bits, with the sign in bit 0x80 of byte 1. The fraction takes 20
            // bits as millionths, truncated by the int cast. Example: 40.5 puts degrees 40 in byte
            // 0, and the fraction 500000 = 0x07A120 is split as 0x7 into byte 4, 0xA1 into byte 3
            // and 0x20 into byte 2.
            int LatDDM = (int)((Math.Abs(gps.LatitudeDDM) - LatDeg) * 1000000);
            _gps[1] = (byte)((LatDeg >> 8) & 0x7F | ((gps.LatitudeDDM >= 0) ? 0x00 : 0x80));
            _gps[0] = (byte)LatDeg;
            _gps[4] |= (byte)((LatDDM >> 16) & 0x0F);
            _gps[3] = (byte)(LatDDM >> 8);
            _gps[2] = (byte)(LatDDM);
            int LongDeg = (int)Math.Abs(gps.LongitudeDDM);
            // Longitude uses the same layout in bytes 5..9. The fraction's top nibble goes in the
            // low nibble of byte 9, whose upper bits hold the RMC and GGA flags.
            int LongDDM = (int)((Math.Abs(gps.LongitudeDDM) - LongDeg) * 1000000);
            _gps[6] = (byte)((LongDeg >> 8) & 0x7F | ((gps.LongitudeDDM >= 0) ? 0x00 : 0x80));
            _gps[5] = (byte)LongDeg;
            _gps[9] |= (byte)((LongDDM >> 16) & 0x0F);
            _gps[8] = (byte)(LongDDM >> 8);
            _gps[7] = (byte)(LongDDM);

            // Byte 10 holds year minus 2000 in 7 bits, with the month's low bit on top. Byte 11
            // holds the rest of the month in its low 3 bits and the day in its high 5.
            _gps[10] |= (byte)((gps.DateAndTime.Year - 2000) & 0x07F);
            _gps[11] |= (byte)((gps.DateAndTime.Month >> 1) & 0x07);
            _gps[10] |= (byte)((gps.DateAndTime.Month << 7) & 0x080);
            _gps[11] |= (byte)((gps.DateAndTime.Day << 3) & 0xF8);
            // Hour goes in the top 5 bits of byte 13 and minute in the top 6 bits of byte 15. The
            // low bits of those bytes are left for the time count and the speed.
            _gps[13] |= (byte)((gps.DateAndTime.Hour << 3) & 0xF8);
            _gps[15] |= (byte)((gps.DateAndTime.Minute << 2) & 0xFC);

            // Seconds become twentieths of a second in 11 bits, at most 1199. Example: 12.375 s
            // gives 12*20 + 7 = 247, which decodes back as 12 s 350 ms, so anything under 50 ms is
            // lost.
            int Time = gps.DateAndTime.Second * 20 +  gps.DateAndTime.Millisecond / 50; //20Hz hack for new GPS format
            _gps[13] |= (byte)((Time >> 8) & 0x07);
            _gps[12] = (byte)(Time);

            // Tenths of a knot, truncated, kept in 10 bits: byte 14 plus the low two bits of byte
            // 15.
            int knots = (int)((gps.SpeedOverGroundMph * 10) / 1.150757);
            _gps[15] |= (byte)((knots >> 8) & 0x03);
            _gps[14] |= (byte)(knots);

            // Meters times 100000, stored as an Int32 in BitConverter byte order; Elevation reads
            // it back the same way.
            Int32 ElevInt = (Int32)(gps.ElevationMeters * 100000);
            byte[] Elevation = BitConverter.GetBytes(ElevInt);
            _gps[16] = Elevation[0];
            _gps[17] = Elevation[1];
            _gps[18] = Elevation[2];
            _gps[19] = Elevation[3];
	
            // Hundredths of a degree, 16 bits across bytes 20 and 21.
            _gps[21] = (byte)((int)(gps.CourseOverGroundDegrees * 100) >> 8);
            _gps[20] = (byte)((int)(gps.CourseOverGroundDegrees * 100));

            // The magnitude is in hundredths over 15 bits, and west (a negative value) sets bit
            // 0x80 of byte 23.
            _gps[23] |= (byte)(((int)(Math.Abs(gps.MagneticVariation) * 100) >> 8) & 0x7F);
            _gps[22] |= (byte)((int)(Math.Abs(gps.MagneticVariation) * 100));
            _gps[23] |= (byte)((gps.MagneticVariation < 0) ? 0x80 : 0x00);

            // HDOP uses byte 24 plus the low two bits of byte 25. The satellite count fills the
            // upper six bits of byte 25.
            _gps[25] |= (byte)(((int)(gps.HDOP) * 10 >> 8) & 3);
            _gps[24] |= (byte)((gps.HDOP * 10));

	        _gps[25] |= (byte)(gps.Satellites << 2);

            Int32 GeoidInt = (Int32)(gps.Geoid * 100000);
            byte[] Geoid = BitConverter.GetBytes(GeoidInt);
            _gps[26] = Geoid[0];
            _gps[27] = Geoid[1];
            _gps[28] = Geoid[2];
            _gps[29] = Geoid[3];
	
            _gps[9] |= (byte)((gps.RMC) ? 0x10 : 0x00);
            _gps[9] |= (byte)((gps.GGA) ? 0x20 : 0x00);
        }
        /// <summary>
        /// A length other than 30 is ignored.
        /// </summary>
        public byte[] Data { set { if (value.Length == _gps.Length) { Array.Copy(value, _gps, _gps.Length); } } }

        public byte[] GPS1 { set { if (value.Length == 10) { Array.Copy(value, 0, _gps, 0, value.Length); GPS1set = true;; } else { RaltalinProGlobal.Write(new System.Diagnostics.StackTrace(true), "GPS1 length isn't 10", value.Length.ToString()); } } }
        /// <summary>
        /// The chunk fills bytes 10..19. If GPS1 was never set on this instance, the whole buffer
        /// is logged. GPS3 fills bytes 20..29 and silently drops other lengths.
        /// </summary>
        public byte[] GPS2 { set { if (value.Length == 10) {Array.Copy(value, 0, _gps, 10, 10); GPS2set = true; if (!GPS1set) { string NotEqual = ""; foreach (byte B in _gps) { NotEqual += B.ToString() + ","; } RaltalinProGlobal.Write(new System.Diagnostics.StackTrace(true), "GPS1 not initialized before GPS2", NotEqual); } } } }
        public byte[] GPS3 { set { if (value.Length == 10) { Array.Copy(value, 0, _gps, 20, 10); } } }

        public UInt32 Trigger { get; set; }

        /// <summary>
        /// Both gaps must be exactly 1, computed as int differences of the ushort values.
        /// </summary>
        public bool DataSync { get { return (sequence2 - sequence1) == 1 & (sequence3 - sequence2) == 1; } }

        /// <summary>
        /// True when the GPS, DGPS or dead reckoning bit is set. The no-receiver bit on its own
        /// does not count.
        /// </summary>
        public bool DataOK { get { return (_gps[4] & 0x70) != 0; } }

        public bool DifferentialGPS { get { return (_gps[4] & 0x20) != 0; } }

        public string StatusString
        {
            get
            {
                // The order of tests differs from Status: here the GPS bit is checked before DGPS
                // and dead reckoning, so a byte with several bits set can give different answers
                // from the two properties.
                if ((this._gps[4] & 0x80) != 0) { return "No Receiver"; }
                else if ((this._gps[4] & 0x10) != 0) { return "GPS"; }
                else if (DifferentialGPS) { return "DGPS"; }
                else if ((this._gps[4] & 0x40) != 0) { return "DR"; }
                else { return "Invalid"; }
            }
        }

        public GpsLinkStatus Status
        {
            get
            {
                if ((this._gps[4] & 0x80) != 0) { return GpsLinkStatus.No_Receiver; }
                else if ((this._gps[4] & 0x40) != 0) { return GpsLinkStatus.Dead_Reckoning; }
                else if (DifferentialGPS) { return GpsLinkStatus.DGPS; }
                else if ((this._gps[4] & 0x10) != 0) { return GpsLinkStatus.GPS; }
                else { return GpsLinkStatus.Invalid; }
            }
        }

        public double Latitude
        {
            get
            {
                // Mirrors the packing in the GPSPoint constructor: 15-bit degrees plus a 20-bit
                // fraction in millionths, negated when bit 0x80 of byte 1 is set.
                double Lat = ((_gps[1] << 8) & 0x7F00) + (_gps[0]) +
                    ((((_gps[4] << 16) & 0x0F0000) + ((_gps[3] << 8) & 0x00FF00) + (_gps[2])) / 1000000.0);
                return ((_gps[1] & 0x80) != 0) ? -Lat : Lat;
            }
        }

        public double Longitude
        {
            get
            {
                double Log = ((_gps[6] << 8) & 0x7F00) + (_gps[5]) +
                    ((((_gps[9] << 16) & 0x0F0000) + ((_gps[8] << 8) & 0x00FF00) + (_gps[7])) / 1000000.0);
                return ((_gps[6] & 0x80) != 0) ? -Log : Log;
            }
        }

        public DateTime DateAndTime
        {
            get
            {
                int Year = (_gps[10] & 0x7F) + 2000;
                int Month = ((_gps[11] & 0x07) << 1) | ((_gps[10] & 0x80) >> 7);
                int Day = ((_gps[11] & 0xF8) >> 3);
                int Hour = ((_gps[13] & 0xF8) >> 3);
                int Minute = ((_gps[15] & 0xFC) >> 2);
                // The low 3 bits of byte 13 and all of byte 12 form the count of twentieths.
                // Dividing by 20 gives seconds, and the remainder times 50 gives milliseconds.
                int Second = (((_gps[13] & 0x07) << 8) | (_gps[12])) / 20;
                int milli = (((_gps[13] & 0x07) << 8) | (_gps[12])) % 20 * 50;

                DateTime newDateAndTime = new DateTime();
                try
                {
                    // A zero month or day takes today's UTC date. Out-of-range fields throw inside
                    // DateTime, and the catch falls back to the current UTC time.
                    if (Month == 0 || Day == 0) //Before Midnight/After GPS sync
                    {
                        DateTime T = DateTime.UtcNow;
                        newDateAndTime = new DateTime(T.Year, T.Month, T.Day, Hour, Minute, Second, milli);
                    }
                    else
                    {
                        newDateAndTime = new DateTime(Year, Month, Day, Hour, Minute, Second, milli);

                    }
                }
                catch 
                {
                    newDateAndTime = DateTime.Now.ToUniversalTime();
                }

                return newDateAndTime;
            }
        }

        public float SpeedOverGround { get { return (float)(((((ushort)((_gps[15] & 0x03) << 8 | (_gps[14] & 0xFF))) / 10.0) * 1.150757)); } }

        /// <summary>
        /// Read as an Int32 from bytes 16..19 and divided by 100000, so the stored resolution is
        /// 0.00001 m.
        /// </summary>
        public float Elevation { get { return (float)(BitConverter.ToInt32(_gps, 16) / 100000.0); } }

        public float CourseOverGround { get { return (float)(((ushort)(_gps[21] << 8 | _gps[20])) / 100.0); } } //Decimal Degress True

        public float MagneticVariation
        {
            get
            {
                // A 15-bit value in hundredths. Example: byte 22 = 0xF4 and byte 23 = 0x01 give
                // 500, i.e. 5.00, which is negated when the west bit is set.
                float MagVar = (float)(((ushort)((_gps[23] & 0x7F) << 8 | _gps[22])) / 100.0);
                if (MagneticVariationDirectionWest) { MagVar = -MagVar; }
                return MagVar;
            }
        } //DecimalDegrees

        public bool MagneticVariationDirectionWest { get { return ((_gps[23] & 0x80) == (0x80)); } }

        public float HDOP { get { return (float)(((ushort)((_gps[25] & 0x3) << 8 | _gps[24])) / 10.0); } } //Decimal

        /// <summary>
        /// The top six bits of byte 25, so the count can range from 0 to 63.
        /// </summary>
        public byte Satellites { get { return (byte)(_gps[25] >> 2); } } //Raw Value

        public float Geoid { get { return (float)(BitConverter.ToInt32(_gps, 26) / 100000.0); } }

        public bool RMC { get { if ((_gps[9] & 0x10) > 0) { return true; } else { return false; } } }

        public bool GGA { get { if ((_gps[9] & 0x20) > 0) { return true; } else { return false; } } }

        public Sample[] Samples
        {
            get
            {
                // Stays empty unless DataSync holds.
                Sample[] samples = new Sample[0];
                if (DataSync)
                {
                    samples = new Sample[10];
                    samples[0] = new Sample(DefaultSamples.GPS.Part_5, new byte[] { _gps[0], _gps[1], _gps[2], _gps[3]});
                    samples[1] = new Sample(DefaultSamples.GPS.Part_6, new byte[] { _gps[4], _gps[5], _gps[6], _gps[7]});
                    samples[2] = new Sample(DefaultSamples.GPS.Part_7, new byte[] { _gps[8], _gps[9], _gps[10], _gps[11]});
                    samples[3] = new Sample(DefaultSamples.GPS.Part_8, new byte[] { _gps[12], _gps[13], _gps[14], _gps[15]});
                    samples[4] = new Sample(DefaultSamples.GPS.Part_9, new byte[] { _gps[16], _gps[17], _gps[18], _gps[19]});
                    samples[5] = new Sample(DefaultSamples.GPS.Part_10, new byte[] { _gps[20], _gps[21], _gps[22], _gps[23]});
                    samples[6] = new Sample(DefaultSamples.GPS.Part_11, new byte[] { _gps[24], _gps[25], _gps[26], _gps[27]});
                    // The 30 bytes do not fill eight 4-byte samples, so the last two bytes of this
                    // sample are zero padding.
                    samples[7] = new Sample(DefaultSamples.GPS.Part_12, new byte[] { _gps[28], _gps[29], 0, 0});
                    samples[8] = new Sample(DefaultSamples.GPS.Part_13, new Byte[] { 0x55, 0x55, 0x55, 0x55 });
                    // Only the low 16 bits of Trigger survive the ushort cast; they go in the last
                    // two bytes of the tenth sample.
                    byte[] temp = BitConverter.GetBytes((ushort)Trigger); 
                    samples[9] = new Sample(DefaultSamples.GPS.Part_14, new Byte[] { 0, 0, temp[0], temp[1] });
                }
                return samples;
            }
        }

        private byte[] _gps = new byte[30];

        public ushort sequence1;
        public ushort sequence2;
        public ushort sequence3;
    }
}
