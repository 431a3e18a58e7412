/*
 * Rebuilds a 16-byte GPS record that arrives either whole or as four 4-byte parts, and decodes
 * bit-packed position, date, time, speed and fix status from it. Each setter copies its bytes into
 * the shared buffer and stamps its arrival time. DataSync uses those stamps to check that the
 * parts came in order and close together. DataOK screens out all-zero records and wrong
 * packet-number bits. ToGPSPoint reads the buffer as decoded values, while Samples returns it as
 * the four raw parts again.
 */
using FenveDor;
using System;
using UnitsLib;

namespace Packets.SevenByte
{
	public class GPS
	{
		/// <summary>
		/// Part 1 fills bytes 0–3, part 2 bytes 4–7, part 3 bytes 8–11 and part 4 bytes 12–15.
		/// </summary>
		private byte[] _gps = new byte[16];

		private DateTime _timeOfGPS1 = DateTime.Now;
		private DateTime _timeOfGPS2 = DateTime.Now;
		private DateTime _timeOfGPS3 = DateTime.Now;
		/// <summary>
		/// Starts at MaxValue so the gap after part 3 is huge, and DataSync stays false until part
		/// 4 or a whole record arrives.
		/// </summary>
		private DateTime _timeOfGPS4 = DateTime.MaxValue;

        #region Public Methods

        public GPSPoint ToGPSPoint()
        {
            GPSPoint gp = new GPSPoint();
            gp.DateAndTime   = this.DateAndTime;
            gp.LatitudeDDM   = this.Latitude;
            gp.LongitudeDDM  = this.Longitude;
            gp.NewGPSFormat  = true;
            gp.SpeedOverGroundMph = this.SpeedOverGround;
            gp.Status        = this.Status;
            return gp;
        }

        public byte[] Data
        {
            set
            {
                // Arrays of any other length are ignored. One timestamp for all four parts makes
                // every DataSync gap zero.
                if (value.Length == _gps.Length)
                {
                    System.Array.Copy(value, _gps, _gps.Length);
                    _timeOfGPS1 = _timeOfGPS2 = _timeOfGPS3 = _timeOfGPS4 = System.DateTime.Now;
                }
            }
        }

        public byte[] GPS1
        {
            set
            {
                if (value.Length == 4)
                {
                    System.Array.Copy(value, 0, _gps, 0, value.Length);
                    _timeOfGPS1 = System.DateTime.Now;
                }
            }
        }

        public byte[] GPS2
        {
            set
            {
                if (value.Length == 4)
                {
                    System.Array.Copy(value, 0, _gps, 4, value.Length);
                    _timeOfGPS2 = System.DateTime.Now;
                }
            }
        }

        public byte[] GPS3
        {
            set
            {
                if (value.Length == 4)
                {
                    System.Array.Copy(value, 0, _gps, 8, value.Length);
                    _timeOfGPS3 = System.DateTime.Now;
                }
            }
        }

        public byte[] GPS4
        {
            set
            {
                if (value.Length == 4)
                {
                    System.Array.Copy(value, 0, _gps, 12, value.Length);
                    _timeOfGPS4 = System.DateTime.Now;
                }
            }
        }

        public bool DataSync
        {
            get
            {
                // Each part must follow the one before it by less than 300 ms. A negative gap fails
                // the test.
                var g2pt1 = _timeOfGPS2.Subtract(_timeOfGPS1);
                var g3pt2 = _timeOfGPS3.Subtract(_timeOfGPS2);
                var g4pt3 = _timeOfGPS4.Subtract(_timeOfGPS3);
                // Example: parts at 0, 100, 250 and 400 ms give gaps of 100, 150 and 150, which
                // pass. Part 4 arriving before part 3 gives a negative gap and fails.
                return (g2pt1.Ticks >= 0 && g2pt1.TotalMilliseconds < 300) && (g3pt2.Ticks >= 0 && g3pt2.TotalMilliseconds < 300) && (g4pt3.Ticks >= 0 && g4pt3.TotalMilliseconds < 300);
            }
        }

        public bool DataOK
        {
            get
            {
                //Check for date init packets
                bool anyByteDifferentThan0 = false;
                // Only bytes 0–12 count, so a record that is zero there fails even when bytes
                // 13–15 are set.
                for (int i = 0; i < 13 && i < _gps.Length; i++)
                {
                    if (_gps[i] != 0)
                    {
                        anyByteDifferentThan0 = true;
                        break;
                    }
                }

                //Packet number check
                return anyByteDifferentThan0 &&
                       (_gps[0] & 0xC0) == 0 &&     //Packet 1 Number check
                       (_gps[5] & 0xC0) == 0;       //Packet 2
            }
        }
        #endregion

        public bool DifferentialGPS
        {
            get
            {
                return ((_gps[10] & 0x10) != 0);            //DGps is True
            }
        }

        public string StatusString
        {
            get
            {
                // The dead-reckoning bit 5 of byte 10 wins over the DGPS bit 4 when both are set,
                // here and in Status.
                if (!DataOK)
                    return "Invalid";
                else if ((_gps[10] & 0x20) != 0)
                    return "DR";
                else if (DifferentialGPS)
                    return "DGPS";
                else
                    return "GPS";
            }
        }

        public GpsLinkStatus Status
        {
            get
            {
                if (!DataOK)
                    return GpsLinkStatus.Invalid;
                else if ((_gps[10] & 0x20) != 0)
                    return GpsLinkStatus.Dead_Reckoning;
                else if (DifferentialGPS)
                    return GpsLinkStatus.DGPS;
                else
                    return GpsLinkStatus.GPS;
            }
        }

        //Position format is ddmm.mmmmm
        public double Latitude
        {
            get
            {
                // The whole part is bytes 2:1 as a 16-bit number. The fraction is the low nibble
                // of byte 0 above bytes 4:3, a 20-bit count of millionths. Bytes 2,1 = 0x11,0xB2
                // with nibble 0x7 and bytes 4,3 = 0xA1,0x20 give 4530 + 0.5 = 4530.5. Bit 4 of
                // byte 0 makes the value negative.
                double data = ((_gps[2] << 8) & 0xFF00) + _gps[1] +
                                ((((_gps[0] << 16) & 0x0F0000) +
                                ((_gps[4] << 8) & 0xFF00) +
                                (_gps[3])
                                ) / 1000000.0);

                if ((_gps[0] & 0x10) != 0)    //Check for negative values
                    return -data;

                return data;
            }
        }

        public double Longitude
        {
            get
            {
                double data = ((_gps[7] << 8) & 0xFF00) + _gps[6] +
                                ((((_gps[5] << 16) & 0x0F0000) +
                                ((_gps[9] << 8) & 0xFF00) +
                                (_gps[8])
                                ) / 1000000.0);

                // Same layout on bytes 5–9, but the sign bit reads the other way: set gives a
                // positive value and clear gives a negative one.
                if ((_gps[5] & 0x10) != 0)    //Check for negative values
                    return data;

                return -data;
            }
        }

        public DateTime DateAndTime
        {
            get
            {
                // Year is the low 7 bits of byte 11 plus 2000. Month puts the low 3 bits of byte
                // 12 above the top bit of byte 11, and day is the top 5 bits of byte 12. Byte 12 =
                // 0x53 with byte 11's top bit set gives day 10 and month 7.
                int Year = (_gps[11] & 0x7F) + 2000;
                int Month = ((_gps[12] & 0x7) << 1) | ((_gps[11] & 0x80) >> 7);
                int Day = (_gps[12] & 0xF8) >> 3;

                // Hours are 5 bits, with bit 0 of byte 10 on top. Minutes are 6 bits, with the
                // top two bits of byte 13 at the bottom. Seconds are the low 6 bits of byte 13.
                int Hours   =  ((_gps[10] & 0x01) << 4)   | ((_gps[14] & 0xF0) >> 4);
                int Minutes =  ((_gps[14] & 0x0F) << 2)   | ((_gps[13] & 0xC0) >> 6);
                int Seconds =  ((_gps[13] & 0x3F));

                DateTime dt = new DateTime();
                try
                {
                    // A zero month or day uses today's UTC date with the decoded time. Any other
                    // out-of-range value throws into the catch, which returns the current UTC
                    // time.
                    if (Month == 0 || Day == 0)
                    {
                        //Use todays date
                        var today = DateTime.UtcNow;
                        dt = new DateTime(today.Year, today.Month, today.Day, Hours, Minutes, Seconds);
                    }
                    else
                    {
                        dt = new DateTime(Year, Month, Day, Hours, Minutes, Seconds);
                    }
                }
                catch
                {
                    dt = DateTime.Now.ToUniversalTime();
                }
                return dt;
            }
        }

        public float SpeedOverGround
        {
            get
            {
                // Speed is a 10-bit count of tenths: byte 15 gives the low 8 bits and bits 1–2 of
                // byte 10 give bits 8–9. A raw 500 (byte 15 = 0xF4, byte 10 bit 1 set) is 50.0
                // before KNOTS_TO_MPH is applied.
                return (float)(((_gps[15] | ((_gps[10] & 0x06) << 7)) / 10.0) * Conversions.KNOTS_TO_MPH);
            }
        }

        public Sample[] Samples
        {
            get
            {
                Sample[] samples = new Sample[0];
                // Parts are returned only when part 2's stamp is under 100 ticks (10 µs) after
                // part 1's, or earlier than it, as happens when the whole-record setter stamps
                // every part at once. Otherwise the array is empty.
                if ((_timeOfGPS2.Subtract(_timeOfGPS1).Ticks) < 100)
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
