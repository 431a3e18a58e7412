/*
 * Assembles one 16-byte GPS record, either whole or as four 4-byte parts, and decodes position,
 * UTC date and time, speed and fix status from its bit fields. Every write stamps the parts it
 * filled with the current time, and DataSync uses those stamps to judge whether the four parts
 * arrived close together. ToGPSPoint copies the decoded values into a GPSPoint, and Samples splits
 * the buffer back into four parts.
 */
using FenveDor;
using System;
using UnitsLib;

namespace FileFormatsStorage.Packets.SevenByte
{
    class GPS
    {
        /// <summary>
        /// Raw record: part 1 fills bytes 0-3, part 2 bytes 4-7, part 3 bytes 8-11 and part 4 bytes
        /// 12-15.
        /// </summary>
        byte[] _gps = new byte[16];
        DateTime _timeOfGPS1 = DateTime.Now;
        DateTime _timeOfGPS2 = DateTime.Now;
        DateTime _timeOfGPS3 = DateTime.Now;
        /// <summary>
        /// Starts at MaxValue so the part 3 to part 4 gap stays far above 300 ms and DataSync stays
        /// false until part 4 or a whole record is written.
        /// </summary>
        DateTime _timeOfGPS4 = DateTime.MaxValue;

        internal GPSPoint ToGPSPoint()
        {
            GPSPoint gps = new GPSPoint();

            gps.DateAndTime = DateAndTime;
            gps.LatitudeDDM = Latitude;
            gps.LongitudeDDM = Longitude;
            gps.NewGPSFormat = true;
            gps.SpeedOverGroundMph = SpeedOverGround;
            gps.Status = Status;

            return gps;
        }

        internal byte[] Data
        {
            set
            {
                // A buffer of any other length is ignored and changes neither the bytes nor the
                // stamps.
                if (value.Length == _gps.Length)
                {
                    Array.Copy(value, _gps, _gps.Length);
                    // All four parts share one stamp, so DataSync passes and Samples returns four
                    // parts.
                    _timeOfGPS1 = _timeOfGPS2 = _timeOfGPS3 = _timeOfGPS4 = DateTime.Now;
                }
            }
        }

        internal byte[] GPS1
        {
            set
            {
                if (value.Length == 4)
                {
                    // A value that is not exactly 4 bytes is ignored, as in the other part
                    // setters.
                    Array.Copy(value, 0, _gps, 0, value.Length);
                    _timeOfGPS1 = DateTime.Now;
                }
            }
        }

        internal byte[] GPS2
        {
            set
            {
                if (value.Length == 4)
                {
                    Array.Copy(value, 0, _gps, 4, value.Length);
                    _timeOfGPS2 = DateTime.Now;
                }
            }
        }

        internal byte[] GPS3
        {
            set
            {
                if (value.Length == 4)
                {
                    Array.Copy(value, 0, _gps, 8, value.Length);
                    _timeOfGPS3 = DateTime.Now;
                }
            }
        }

        internal byte[] GPS4
        {
            set
            {
                if (value.Length == 4)
                {
                    Array.Copy(value, 0, _gps, 12, value.Length);
                    _timeOfGPS4 = DateTime.Now;
                }
            }
        }

        /// <summary>
        /// Each part must arrive under 300 ms after the one before it. A part stamped earlier than
        /// its predecessor gives a negative gap, and that fails.
        /// </summary>
        internal bool DataSync => (_timeOfGPS2 >= _timeOfGPS1 && _timeOfGPS2.Subtract(_timeOfGPS1).TotalMilliseconds < 300)
                                                      && (_timeOfGPS3 >= _timeOfGPS2 && _timeOfGPS3.Subtract(_timeOfGPS2).TotalMilliseconds < 300)
                                                      && (_timeOfGPS4 >= _timeOfGPS3 && _timeOfGPS4.Subtract(_timeOfGPS3).TotalMilliseconds < 300);

        internal bool DataOK
        {
            get
            {
                bool anyByteDifferentThan0 = false;

                // Only bytes 0-12 are checked for a non-zero value, so a record whose only
                // non-zero bytes are 13-15 fails.
                for (int GPSPos = 0; GPSPos < 13 && GPSPos < _gps.Length; GPSPos++)
                    if (_gps[GPSPos] != 0x00)
                        anyByteDifferentThan0 = true;

                // The top two bits of byte 0 (latitude) and byte 5 (longitude) must be clear.
                bool validLatitude = (_gps[0] & 0xC0) == 0x00;
                bool validLongitude = (_gps[5] & 0xC0) == 0x00;

                return anyByteDifferentThan0 && validLatitude && validLongitude;
            }
        }
        internal bool DifferentialGPS => (_gps[10] & 0x10) != 0;
        /// <summary>
        /// Uses the same order as Status: invalid first, then dead reckoning (bit 0x20 of byte 10)
        /// over differential (bit 0x10).
        /// </summary>
        internal string StatusString => !DataOK ? "Invalid" : ((_gps[10] & 0x20) != 0) ? "DR" : DifferentialGPS ? "DGPS" : "GPS";
        internal GpsLinkStatus Status
        {
            get
            {
                if (!DataOK) return GpsLinkStatus.Invalid;
                if ((_gps[10] & 0x20) != 0) return GpsLinkStatus.Dead_Reckoning;
                else if (DifferentialGPS) return GpsLinkStatus.DGPS;
                else return GpsLinkStatus.GPS;
            }
        }

        internal double Latitude
        {
            get
            {
                // Whole degrees are bytes 2:1, and the fraction is 20 bits from the low nibble of
                // byte 0 and bytes 4:3, divided by a million; for example byte 1 = 45, byte 4 =
                // 0x01, byte 3 = 0xF4 gives 45 + 500/1e6 = 45.0005.
                int Degree = ((_gps[2] << 8) & 0x0000FF00) + (_gps[1]);
                int MMM = ((_gps[0] << 16) & 0x000F0000) + ((_gps[4] << 8) & 0x0000FF00) + (_gps[3]);
                double lat = Degree + MMM / 1000000.0;

                // Bit 0x10 of byte 0 makes the latitude negative.
                if ((_gps[0] & 0x10) != 0) return -lat;

                return lat;
            }
        }

        internal double Longitude
        {
            get
            {
                int Degree = ((_gps[7] << 8) & 0x0000FF00) + (_gps[6]);
                int MMM = ((_gps[5] << 16) & 0x000F0000) + ((_gps[9] << 8) & 0x0000FF00) + (_gps[8]);
                double lon = Degree + MMM / 1000000.0;

                // Here the sign bit works the other way round: bit 0x10 of byte 5 set keeps the
                // value positive, and clear negates it.
                if ((_gps[5] & 0x10) != 0) return lon;

                return -lon;
            }
        }

        internal DateTime DateAndTime
        {
            get
            {
                // Month joins the low 3 bits of byte 12 with the top bit of byte 11; for example
                // byte 12 = 0x7B with that bit set gives month (3 << 1) + 1 = 7 and day 0x78 >> 3
                // = 15.
                int Year = (_gps[11] & 0x7F) + 2000;
                int Month = ((_gps[12] & 0x07) << 1) + ((_gps[11] & 0x80) >> 7);
                int Day = (_gps[12] & 0xF8) >> 3;
                // Hour takes its high bit from bit 0 of byte 10 and its low nibble from byte 14.
                int Hour = ((_gps[10] & 0x01) << 4) + ((_gps[14] & 0xF0) >> 4);
                int Minute = ((_gps[14] & 0x0F) << 2) + ((_gps[13] & 0xC0) >> 6);
                int Second = (_gps[13] & 0x3F);

                DateTime dt = new DateTime();

                try
                {
                    // A zero month or day keeps the decoded time but puts it on today's UTC date.
                    if (Month == 0 || Day == 0)
                    {
                        DateTime utcNow = DateTime.UtcNow;

                        dt = new DateTime(utcNow.Year, utcNow.Month, utcNow.Day, Hour, Minute, Second);
                    }
                    else dt = new DateTime(Year, Month, Day, Hour, Minute, Second);
                }
                catch
                {
                    // Fields out of range, such as hour 24 or month 13, make the constructor
                    // throw, and the current UTC time is returned instead.
                    dt = DateTime.Now.ToUniversalTime();
                }

                return dt;
            }
        }

        internal float SpeedOverGround
        {
            get
            {
                // Shift binds before OR, so bits 1-2 of byte 10 become bits 8-9, giving 0-1023
                // tenths of a knot; byte 15 = 44 with those bits clear is 4.4 knots.
                int speed = _gps[15] | (_gps[10] & 0x06) << 7;

                double SOG_knots = (speed / 10.0);

                return ((float)(SOG_knots * Conversions.KNOTS_TO_MPH));
            }
        }

        internal Sample[] Samples
        {
            get
            {
                Sample[] samples = new Sample[0];

                // Fewer than 100 ticks (10 µs) between the first two stamps holds after a
                // whole-record write, and also for any negative gap; otherwise the array is empty.
                if (_timeOfGPS2.Subtract(_timeOfGPS1).Ticks < 100)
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
