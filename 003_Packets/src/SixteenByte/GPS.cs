/*
 * Holds a 16-byte GPS record and decodes position, date, speed and fix status from its packed bit
 * fields. The record is filled all at once through Data, or as a 10-byte GPS1 chunk followed by a
 * GPS2 chunk. ToGPSPoint gathers the decoded values. Samples splits the raw bytes into four 4-byte
 * samples once the two chunk sequence numbers are consecutive.
 */
using System;
using FenveDor;


namespace Packets.SixteenByte
{
    public class GPS
    {
        private byte[] _gps = new byte[16];
        private bool GPS1set;

        public GPSPoint ToGPSPoint()
        {
            return new GPSPoint { DateAndTime = DateAndTime, LatitudeDDM = Latitude, LongitudeDDM = Longitude, NewGPSFormat = true, SpeedOverGroundMph = SpeedOverGround, Status = Status};
        }
        
        /// <summary>
        /// A length other than 16 is ignored and nothing is logged.
        /// </summary>
        public byte[] Data { set { if (value.Length == _gps.Length) { Array.Copy(value, _gps, _gps.Length); } } }

        public byte[] GPS1 { set { if (value.Length == 10) { Array.Copy(value, 0, _gps, 0, value.Length); GPS1set = true;} else { RaltalinProGlobal.Write(new System.Diagnostics.StackTrace(true), "GPS1 length isn't 10", value.Length.ToString()); } } }
        /// <summary>
        /// Only the first 6 bytes of the 10-byte chunk are used; they fill positions 10..15. If
        /// GPS1 was never set on this instance, the buffer is logged as a comma-separated list.
        /// </summary>
        public byte[] GPS2 { set { if (value.Length == 10) {Array.Copy(value, 0, _gps, 10, 6);  if (!GPS1set) { string NotEqual = ""; foreach (byte B in _gps) { NotEqual += B.ToString() + ","; } RaltalinProGlobal.Write(new System.Diagnostics.StackTrace(true), "GPS1 not initialized ", NotEqual); } } } }

        public ushort sequence1;
        public ushort sequence2;

        /// <summary>
        /// The ushort operands are promoted to int, so sequence1 65535 followed by sequence2 0
        /// gives -65535 and does not count as in sync.
        /// </summary>
        public bool DataSync { get { return (sequence2 - sequence1) == 1; } }

        /// <summary>
        /// Requires the top two bits of both byte 0 and byte 5 to be zero.
        /// </summary>
        public bool DataOK { get { return (_gps[0] & 0xC0) == 0x00 & (_gps[5] & 0xC0) == 0x00; } }

        public bool DifferentialGPS { get { return ((_gps[10] & 0x10) != 0); } }

        public string StatusString 
        { 
            get 
            {
                if (!DataOK) { return "Invalid"; }
                else if ((this._gps[10] & 0x20) != 0) { return "DR"; }
                else if (DifferentialGPS) { return "DGPS"; }
                else { return "GPS"; }
            } 
        }

        public GpsLinkStatus Status 
        { 
            get 
            {
                // Dead reckoning (bit 0x20 of byte 10) takes precedence over the differential bit
                // 0x10.
                if (!DataOK) { return GpsLinkStatus.Invalid; }
                else if ((this._gps[10] & 0x20) != 0) { return GpsLinkStatus.Dead_Reckoning; }
                else if (DifferentialGPS) { return GpsLinkStatus.DGPS; }
                else { return GpsLinkStatus.GPS; }
            } 
        }

        public double Latitude {
            get
            {
                // Whole degrees are the 16-bit value in bytes 2:1. The fraction is 20 bits in
                // millionths: the low nibble of byte 0, then bytes 4 and 3. Example: byte1 40,
                // byte0 nibble 0x7, byte4 0xA1 and byte3 0x20 give 40 + 500000/1e6 = 40.5. Bit
                // 0x10 of byte 0 makes the result negative.
                double Lat = ((_gps[2] << 8) & 0xFF00) + (_gps[1]) +
                    ((((_gps[0] << 16) & 0x0F0000) + ((_gps[4] << 8) & 0xFF00) + (_gps[3])) / 1000000.0);
                return ((_gps[0] & 0x10) != 0) ? -Lat : Lat;
            }
        }

        public double Longitude {
            get
            {
                double Log = ((_gps[7] << 8) & 0xFF00) + (_gps[6]) +
                    ((((_gps[5] << 16) & 0x0F0000) + ((_gps[9] << 8) & 0xFF00) + (_gps[8])) / 1000000.0); //Different for East/West
                // The sign sense is the reverse of Latitude: bit 0x10 of byte 5 set keeps the
                // value positive, and clear negates it.
                return ((_gps[5] & 0x10) != 0) ? Log : -Log;
            }
        }

        public DateTime DateAndTime
        {
            get
            {
                // Several fields straddle bytes. Month's low bit is the top bit of byte 11, hour's
                // high bit is bit 0 of byte 10, and minute's low two bits are the top of byte 13.
                int Year = (_gps[11] & 0x7F) + 2000;
                int Month = ((_gps[12] & 0x07) << 1) | ((_gps[11] & 0x80) >> 7);
                int Day = ((_gps[12] & 0xF8) >> 3);
                int Hour = ((_gps[10] & 0x01) << 4) | ((_gps[14] & 0xF0) >> 4);
                int Minute = ((_gps[14] & 0x0F) << 2) | ((_gps[13] & 0xC0) >> 6); 
                int Second = (_gps[13] & 0x3F);

                DateTime newDateAndTime = new DateTime();
                try
                {
                    // A zero month or day takes today's UTC date with the decoded time. Any
                    // out-of-range field makes the DateTime constructor throw, and the catch
                    // returns the current UTC time instead.
                    if (Month == 0 || Day == 0) //Before Midnight/After GPS sync
                    {
                        DateTime T = DateTime.UtcNow;
                        newDateAndTime = new DateTime(T.Year, T.Month, T.Day, Hour, Minute, Second);
                    }
                    else
                    {
                        newDateAndTime = new DateTime(Year, Month, Day, Hour, Minute, Second);

                    }
                }
                catch 
                {
                    newDateAndTime = DateTime.Now.ToUniversalTime();
                }

                return newDateAndTime;
            }
        }

        /// <summary>
        /// The raw value is tenths of a knot in 10 bits: byte 15, plus bits 1-2 of byte 10 as bits
        /// 8-9 (the shift binds before the OR). Example: raw 100 is 10.0 knots, which times
        /// 1.150757 is about 11.51 mph.
        /// </summary>
        public float SpeedOverGround { get { return (float)(((UInt16)(_gps[15] | (_gps[10] & 0x06) << 7) / 10.0) * 1.150757); } }  

        public Sample[] Samples
        {
            get
            {
                Sample[] samples = new Sample[0];
                // When the sequence numbers are not consecutive, an empty array is returned.
                if (DataSync)
                {
                    samples = new Sample[4];
                    samples[0] = new Sample(DefaultSamples.GPS.Part_1, new byte[] { _gps[0], _gps[1], _gps[2], _gps[3] });
                    samples[1] = new Sample(DefaultSamples.GPS.Part_2, new byte[] { _gps[4], _gps[5], _gps[6], _gps[7] });
                    samples[2] = new Sample(DefaultSamples.GPS.Part_3, new byte[] { _gps[8], _gps[9], _gps[10], _gps[11] });
                    samples[3] = new Sample(DefaultSamples.GPS.Part_4, new byte[] { _gps[12], _gps[13], _gps[14], _gps[15] });
                }
                return samples;
            }
        }

    }
}
