/*
 * Parses two ASCII receiver logs shaped as header;comma fields*checksum into typed samples. Each
 * constructor splits the sentence on ';' and '*' and parses the middle part by position, reading
 * decimals with invariant culture. It then computes GpsUtilities.Crc32 over the text between the
 * first character and '*' and compares it, ignoring case, with the trailing hex text. Any
 * exception is swallowed, so a bad sentence leaves IsValid false and keeps whatever fields were
 * parsed before the failure. Computed properties scale raw counts and turn GPS week and seconds
 * into a DateTime.
 */
using System;
using System.Globalization;
using System.Linq;

namespace Packets.NMEA
{
    #region RawImusaSample
    /// <summary>
    /// Raw integer axis counts are stored as received and scaled only when the unit properties are
    /// read.
    /// </summary>
    public class RawimusaSample
    {
        public string RAWIMUSHeader { get; private set; }
        public uint Week { get; private set; }
        public double SecondsIntoWeek { get; private set; }
        public uint IMUStatus { get; private set; }
        public int ZAccelOutput { get; private set; }
        public int YAccelOutput { get; private set; }
        public int XAccelOutput { get; private set; }
        public int ZGyroOutput { get; private set; }
        public int YGyroOutput { get; private set; }
        public int XGyroOutput { get; private set; }
        public uint CRC { get; private set; }
        public bool IsValid { get; private set; }

        /// <summary>
        /// Multiplier from a raw gyro count to the GyroDegreeSec values; the acceleration factor
        /// below does the same for the AccelMeterSqrSec values.
        /// </summary>
        internal readonly double GyroscopeScaleFactor = 9.765625e-10;
        internal readonly double AccelerationScaleFactor = 2.992752075195313e-08;
        internal const double DataRate = 125.0;
        internal const double ONE_G = 9.80665;

        public double ZAccelMeterSqrSec
        {
            // Example: a raw count of 1,000,000 gives 1,000,000 × 2.992752075195313e-08 ≈ 0.0299.
            get { return ZAccelOutput * AccelerationScaleFactor; }
        }

        public double YAccelMeterSqrSec
        {
            get { return YAccelOutput * AccelerationScaleFactor; }
        }

        public double XAccelMeterSqrSec
        {
            get { return XAccelOutput * AccelerationScaleFactor; }
        }

        public double ZGyroDegreeSec
        {
            get { return ZGyroOutput * GyroscopeScaleFactor; }
        }
        public double YGyroDegreeSec
        {
            get { return YGyroOutput * GyroscopeScaleFactor; }
        }

        public double XGyroDegreeSec
        {
            get { return XGyroOutput * GyroscopeScaleFactor; }
        }
        /// <summary>
        /// Example: Week 2000 and SecondsIntoWeek 100 give the epoch plus 14000 days plus 82
        /// seconds, as a UTC DateTime.
        /// </summary>
        public DateTime DateAndTime
        {
            get
            {
                //GPS timestamps are expressed in weeks and seconds since the GPS epoch,
                //Sunday January 6th, 1980 UTC.

                var gpsEpoch = new DateTime(1980, 1, 6, 0, 0, 0, DateTimeKind.Utc);
                gpsEpoch = gpsEpoch.AddDays(Week * 7);                 //Add GPS week
                gpsEpoch = gpsEpoch.AddSeconds(SecondsIntoWeek - 18);  //Subtract GPS-UTC leap seconds
                return gpsEpoch;
            }
        }
        public RawimusaSample(string sentence)
        {
            try
            {
                // RemoveEmptyEntries drops empty pieces, so a complete sentence yields header,
                // fields and checksum, and one missing a part yields fewer than three pieces.
                string[] sentenceParts = sentence.Split(new char[] { ';', '*' }, StringSplitOptions.RemoveEmptyEntries);
                // The header is stored only when all three parts exist. With fewer, the code still
                // reads parts 1 and 2, and a missing index throws into the outer catch, leaving
                // IsValid false.
                if(sentenceParts.Length == 3)
                {
                    RAWIMUSHeader = sentenceParts[0];
                }
                // StringSplitOptions.None keeps empty fields, so each value stays at its fixed
                // index.
                string[] parameters = sentenceParts[1].Split(new char[] { ',' }, StringSplitOptions.None);
                try
                {
                    if(parameters.Length >= 9)
                    {
                        Week = uint.Parse(parameters[0]);
                        SecondsIntoWeek = double.Parse(parameters[1], CultureInfo.InvariantCulture);
                        // The status field is hexadecimal text, so "1F" gives 31.
                        IMUStatus = Convert.ToUInt32(parameters[2], 16);
                        ZAccelOutput = int.Parse(parameters[3]);
                        YAccelOutput = int.Parse(parameters[4]);
                        XAccelOutput = int.Parse(parameters[5]);
                        ZGyroOutput = int.Parse(parameters[6]);
                        YGyroOutput = int.Parse(parameters[7]);
                        XGyroOutput = int.Parse(parameters[8]);
                    }
                    else
                    {
                        IsValid = false;
                    }
                }
                catch(Exception)
                {
                    IsValid = false;
                }

                

                //Use CRC from sentence and calculate CRC from current data to validate sentence .
                //https://www.novatel.com/assets/Documents/Manuals/om-20000144.pdf

                string crc = FenveDor.GpsUtilities.Crc32(sentence.Substring(1, sentence.IndexOf("*") - 1));
                // The final IsValid comes from the '%RAWIMUSA' prefix and the checksum match. If
                // the sentence has no '*', IndexOf returns -1, the Substring above throws and the
                // outer catch leaves IsValid false.
                IsValid = (sentence.StartsWith("%RAWIMUSA") && (crc.ToLower() == sentenceParts[2].ToLower()));
            }
            catch  {     };
        }
    }

    #endregion

    /// <summary>
    /// Unlike the IMU sample, nothing is parsed unless the sentence splits into exactly three
    /// parts.
    /// </summary>
    public class InspvaSample
    {
        public string INSPVAHeader { get; private set; }
        //#INSPVAA  
        //INS Position, Velocity, and Attitude  
        //This log contains the position, velocity and attitude (yaw, pitch and
        //roll) data once INS has completed any motion detection and dynamics
        //sequences and can compute a solution.

        public uint Week { get; private set; }
        public double Seconds { get; private set; }
        public double Latitude { get; private set; }
        public double Longitude { get; private set; }
        public double Height { get; private set; }
        public double NorthVelocity { get; private set; }
        public double EastVelocity { get; private set; }
        public double UpVelocity { get; private set; }
        public double Roll { get; private set; }
        public double Pitch { get; private set; }
        public double Azimuth { get; private set; }
        public string Status { get; private set; }
        public uint Crc { get; private set; }
        public bool IsValid { get; private set; }

        //UTC =>
        public DateTime DateAndTime
        {
            get
            {
                // Same week and seconds conversion as the IMU sample, minus 18 s, but the result
                // has DateTimeKind.Unspecified rather than Utc.
                var result = new DateTime(1980, 1, 6);
                result = result.AddDays(Week * 7);
                return result.AddSeconds(Seconds - 18);
            }
        }
        public double VelocityMagnitude
        {
            get
            {
                // Euclidean norm of the three velocity components; for example north 3, east 4 and
                // up 0 give 5.
                return System.Math.Sqrt((NorthVelocity * NorthVelocity) + (EastVelocity * EastVelocity) + (UpVelocity * UpVelocity));
            }
        }

        public InspvaSample(string sentence)
        {
            try
            {
                string[] sentenceParts = sentence.Split(new char[] { ';', '*' }, StringSplitOptions.RemoveEmptyEntries);
                if (sentenceParts.Length == 3)
                {
                    INSPVAHeader = sentenceParts[0];
                    string[] parameters = sentenceParts[1].Split(new char[] { ',' }, StringSplitOptions.None);
                    try
                    {
                        // Status is read from index 11, so parsing completes only with at least 12
                        // fields. With exactly 11 the read throws, and the catch leaves IsValid
                        // false.
                        if (parameters.Length >= 11)
                        {
                            Week = uint.Parse(parameters[0]);
                            Seconds = double.Parse(parameters[1], CultureInfo.InvariantCulture);
                            Latitude = double.Parse(parameters[2], CultureInfo.InvariantCulture);
                            Longitude = double.Parse(parameters[3], CultureInfo.InvariantCulture);
                            Height = double.Parse(parameters[4], CultureInfo.InvariantCulture);
                            NorthVelocity = double.Parse(parameters[5], CultureInfo.InvariantCulture);
                            EastVelocity = double.Parse(parameters[6], CultureInfo.InvariantCulture);
                            UpVelocity = double.Parse(parameters[7], CultureInfo.InvariantCulture);
                            Roll = double.Parse(parameters[8], CultureInfo.InvariantCulture);
                            Pitch = double.Parse(parameters[9], CultureInfo.InvariantCulture);
                            Azimuth = double.Parse(parameters[10], CultureInfo.InvariantCulture);
                            Status = parameters[11];

                            string crc = FenveDor.GpsUtilities.Crc32(sentence.Substring(1, sentence.IndexOf("*") - 1));
                            // The checksum is tested only after every field has parsed, and the
                            // sentence must also begin with '#INSPVA'.
                            IsValid = (sentence.StartsWith("#INSPVA") && (crc.ToLower() == sentenceParts[2].ToLower()));
                        }
                        else
                        {
                            IsValid = false;
                        }
                    }
                    catch (Exception)
                    {
                        IsValid = false;
                    }
                }
            }
            catch { };
        }
    }
}
