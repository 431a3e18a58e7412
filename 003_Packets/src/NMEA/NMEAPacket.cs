/*
 * Parses NMEA GGA and RMC sentences into typed values. Both constructors split on commas, '*', CR
 * and LF and read fields by fixed index. Position numbers are converted with
 * GpsUtilities.DegreesDecimalMinutesToDecimalDegrees and negated for S and W. GpsUtilities.Crc8
 * over the text between the leading character and the last three characters is then compared with
 * the final token. Parse errors are swallowed, leaving the validity flag false and later fields at
 * their defaults.
 */
using FenveDor;
using System;
using System.Globalization;

namespace Packets.NMEA
{
    #region GgaSample
    public class GgaSample
    {
        public DateTime UTC { get; private set; }
        public double Latitude { get; private set; }
        public double Longitude { get; private set; }
        public GgaFixQuality Quality { get; private set; }
        public int SVs { get; private set; }
        public double HDOP { get; private set; }
        public double OrthometricHeight { get; private set; }
        public double GeoidSeparation { get; private set; }
        public double AgeOfDifferentialGPSData { get; private set; }
        public string ReferenceStationID { get; private set; }
        public bool IsValid { get; private set; }

        public GgaSample(string sentence)
        {
            try
            {
                string[] parts = sentence.Split(new char[] { ',', '*', '\r', '\n' });

                // Sixteen tokens put the checksum at index 15. A trailing CR or LF adds empty
                // tokens, so the checksum only matches when the sentence ends right after its two
                // checksum characters. The time is parsed alone, so UTC carries the current date,
                // for example "123519" gives 12:35:19 today.
                if (parts.Length >= 16)
                {
                    // time is HHMMSS
                    UTC = DateTime.ParseExact(parts[1], new string[] { "HHmmss", "HHmmss.f", "HHmmss.ff", "HHmmss.fff" }, CultureInfo.InvariantCulture, DateTimeStyles.None);

                    Latitude = GpsUtilities.DegreesDecimalMinutesToDecimalDegrees(double.Parse(parts[2], CultureInfo.InvariantCulture));
                    if (parts[3] == "S")
                        Latitude = -Latitude;

                    Longitude = GpsUtilities.DegreesDecimalMinutesToDecimalDegrees(double.Parse(parts[4], CultureInfo.InvariantCulture));
                    if (parts[5] == "W")
                        Longitude = -Longitude;

                    // The fix-quality number is cast without a range check, so an unknown value
                    // becomes an unnamed enum value.
                    Quality = (GgaFixQuality)(int.Parse(parts[6]));
                    SVs = int.Parse(parts[7]);
                    HDOP = double.Parse(parts[8], CultureInfo.InvariantCulture);
                    OrthometricHeight = double.Parse(parts[9], CultureInfo.InvariantCulture);
                    // Tokens 10 and 12 are skipped; only the numbers at 9 and 11 are read.
                    GeoidSeparation = double.Parse(parts[11], CultureInfo.InvariantCulture);
                    double age;
                    // An empty or unreadable age field leaves the age at 0.
                    if (double.TryParse(parts[13], NumberStyles.Float, CultureInfo.InvariantCulture, out age))
                        AgeOfDifferentialGPSData = age;
                    ReferenceStationID = parts[14];

                    // sentence checksum
                    string crcCheck = GpsUtilities.Crc8(sentence.Substring(1, sentence.Length - 4));



                    // For "...*47" the hashed text runs from after the first character to just
                    // before '*', and "47" is the token compared.
                    IsValid = (crcCheck.ToLower() == parts[parts.Length - 1].ToLower());
                }
            }
            catch { };
        }
    }
    #endregion
    #region RmcSample
    /// <summary>
    /// Fields start as no link, not valid, zero position and speed, and Utc at local construction
    /// time; the internal constructor keeps all of these.
    /// </summary>
    public class RmcSample
    {
        #region Fields
            bool _valid = false;
            double _latitude = 0.0;
            double _longitude = 0.0;
            double _speed = 0.0;
            double _trackAngle = 0.0;
            DateTime _utc = DateTime.Now;
            RmcStatus _status = RmcStatus.No_Link;

        public bool ReadyToUpdate = true;
        #endregion
        #region Constructors
        internal RmcSample()
        {
        }

        public RmcSample(string sentence)
        {
            try
            {
                // No token count is checked, so a short sentence throws on its first missing index
                // and the catch keeps what was already set.
                string[] parts = sentence.Split(new char[] { ',', '*', '\r', '\n' });

                // status
                switch (parts[2])
                {
                    // The status letter at index 2 picks the link state; N and V both mean
                    // invalid, and an empty or unlisted letter gives No_Link.
                    case "A":
                        _status = RmcStatus.Valid;
                        break;
                    case "D":
                        _status = RmcStatus.Differential;
                        break;
                    case "E":
                        _status = RmcStatus.Estimated;
                        break;
                    case "N":
                    case "V":
                        _status = RmcStatus.Invalid;
                        break;
                    default:
                        _status = RmcStatus.No_Link;
                        break;
                }

                _latitude = GpsUtilities.DegreesDecimalMinutesToDecimalDegrees(double.Parse(parts[3], CultureInfo.InvariantCulture));
                if (parts[4] == "S")
                    _latitude = -_latitude;

                _longitude = GpsUtilities.DegreesDecimalMinutesToDecimalDegrees(double.Parse(parts[5], CultureInfo.InvariantCulture));
                if (parts[6] == "W")
                    _longitude = -_longitude;

                // An empty speed or track field keeps 0, and text that fails to parse also leaves
                // 0.
                if (parts[7] != "")
                    double.TryParse(parts[7], NumberStyles.Float, CultureInfo.InvariantCulture, out _speed);

                if (parts[8] != "")
                    double.TryParse(parts[8], NumberStyles.Float, CultureInfo.InvariantCulture, out _trackAngle);

                // DDMMYY
                int year = 2000 + int.Parse(parts[9].Substring(4, 2));
                // Token 9 is ddmmyy; the year line above adds 2000 to yy, so yy = 99 gives 2099.
                int month = int.Parse(parts[9].Substring(2, 2));
                int day = int.Parse(parts[9].Substring(0, 2));

                // time is HHMMSS
                int hour = int.Parse(parts[1].Substring(0, 2));
                int min = int.Parse(parts[1].Substring(2, 2));
                // Seconds take everything after hhmm, fraction included, and are truncated to
                // whole seconds when the DateTime is built; "123519.45" gives 12:35:19.
                double sec = double.Parse(parts[1].Substring(4, parts[1].Length - 4), CultureInfo.InvariantCulture);
                int ms = 0;

                try
                {
                    // Only the first digit after '.' is kept, in 100 ms steps, so ".45" gives 400
                    // ms.
                    ms = int.Parse(parts[1].Substring(parts[1].IndexOf('.') + 1, 1)) * 100;
                }
                catch(Exception e)
                {
                    Console.WriteLine(e);
                }
                 
                // An impossible date or time throws here into the outer catch, leaving _utc at its
                // default and _valid false.
                _utc = new DateTime(year, month, day, hour, min, (int)(sec), ms);
                   
                // sentence checksum
                string crcCheck = GpsUtilities.Crc8(sentence.Substring(1, sentence.Length - 4));
                // Same checksum rule as the GGA parse; a sentence failing it still fills position,
                // speed and time.
                _valid = (crcCheck.ToLower() == parts[parts.Length - 1].ToLower());
            }
            catch { }
        }
        #endregion

        #region Properties
        public bool Valid { get { return _valid; } }
        public double Latitude { get { return _latitude; } }
        public double Longitude { get { return _longitude; } }
        /// <summary>
        /// Speed is the only value with a setter.
        /// </summary>
        public double SpeedKnots { get { return _speed; } set { _speed = value; } }
        public double TrackAngle { get { return _trackAngle; } }
        public DateTime Utc { get { return _utc; } }
        public RmcStatus Status { get { return _status; } }
        #endregion
    }
    #endregion
}
