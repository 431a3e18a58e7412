/*
 * Turns a GPS week number plus seconds into a DateTime by counting whole weeks from a fixed epoch,
 * then subtracting a leap-second count. The count comes from a table sorted newest first.
 * GpsTimeToUTC calls LeapSeconds, which scans that table in order and stops at the first match, so
 * new entries must go at the top.
 */
using System;

namespace UnitsLib
{
    public class GNSS
    {
        private static readonly DateTime Epoch = new DateTime(1980, 1, 6);

        // http://www.survmast.gla.ac.uk/gps/ExtraMaterial/Available/PaperGPSTime.pdf
        private static readonly Tuple<DateTime, int>[] GPSLeapSecondDateTable = new[] { 
            new Tuple<DateTime, int>(new DateTime(2016, 12, 31), 18),
            new Tuple<DateTime, int>(new DateTime(2015, 7, 1), 17), // https://confluence.slac.stanford.edu/display/ppareg/conversion+from+gpsTime+to+unix+time+and+utc
            new Tuple<DateTime, int>(new DateTime(2012, 7, 1), 16),
            new Tuple<DateTime, int>(new DateTime(2009, 1, 1), 15),
            new Tuple<DateTime, int>(new DateTime(2006, 1, 1), 14),
            new Tuple<DateTime, int>(new DateTime(1999, 1, 1), 13),
            new Tuple<DateTime, int>(new DateTime(1997, 7, 1), 12),
            new Tuple<DateTime, int>(new DateTime(1996, 1, 1), 11),
            new Tuple<DateTime, int>(new DateTime(1994, 7, 1), 10),
            new Tuple<DateTime, int>(new DateTime(1993, 7, 1), 9),
            new Tuple<DateTime, int>(new DateTime(1992, 7, 1), 8),
            new Tuple<DateTime, int>(new DateTime(1991, 1, 1), 7),
            new Tuple<DateTime, int>(new DateTime(1990, 1, 1), 6),
            new Tuple<DateTime, int>(new DateTime(1988, 1, 1), 5),
            new Tuple<DateTime, int>(new DateTime(1985, 7, 1), 4),
            new Tuple<DateTime, int>(new DateTime(1983, 7, 1), 3),
            new Tuple<DateTime, int>(new DateTime(1982, 7, 1), 2),
            new Tuple<DateTime, int>(new DateTime(1981, 1, 1), 1)
        };

        /// <summary>
        /// Returns the count from the first, newest entry that is strictly earlier than dt. A dt
        /// equal to an entry's date gets the older count, and a dt before every entry gets 0.
        /// </summary>
        private static double LeapSeconds(DateTime dt)
        {
            foreach (var item in GPSLeapSecondDateTable) 
            {
                if (dt > item.Item1)
                    return item.Item2;
            }

            return 0;
        }

        /// <summary>
        /// Converts a GPS datetime (Week + Seconds since the start of the week) into a UTC datetime (no leap seconds).
        /// </summary>
        public static DateTime GpsTimeToUTC(int Week, double Seconds)
        {
            // Only the epoch's date part is copied. If AddDays or AddSeconds throws, as on
            // DateTime overflow for a huge week, the empty catch returns ret at the last value it
            // reached.
            var ret = new DateTime(Epoch.Year, Epoch.Month, Epoch.Day);
            try
            {
                ret = ret.AddDays(Week * 7);
                // Leap seconds are looked up for the week's start, not for the final instant. Week
                // 1 with 100 seconds lands 7 days past the epoch, gets 0 leap seconds, and adds
                // 100 s.
                ret = ret.AddSeconds(Seconds - LeapSeconds(ret));
            }
            catch (Exception)
            {
            }

            return ret;
        }
    }
}
