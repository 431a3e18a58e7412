/*
 * Reads and writes the fixed-width LDF header, whose text fields are stored with a reversible
 * nibble scramble. ParseHeader reads a 4-byte version tag and passes the same BinaryReader to one
 * of four layout readers, which read fields in a fixed order into a RaltalinData. BuildHeader
 * writes only the V5.0 layout, field by field, into a MemoryStream. Text goes through ReadValue
 * and the EncodeString overloads. The time-of-day, month, day and direction bytes are stored raw.
 */
using System;
using System.Text;
using FenveDor;
using System.IO;
using UnitsLib;
using System.Text.RegularExpressions;

namespace FileFormatsStorage.LDF
{
    [System.Runtime.InteropServices.Guid("5b76675f-de32-11db-8314-0800200c9a66")]
    class Header
    {
        /// <summary>
        /// Returns a length-byte field unscrambled and trimmed. A read exception is logged and
        /// swallowed, and bytes that Read did not fill stay zero, so a short read decodes the
        /// partial buffer instead of throwing.
        /// </summary>
        static string ReadValue(ref BinaryReader br,int length)
        {
            byte[] b = new byte[length];
            try
            {
                br.Read(b, 0, length);
            }
            catch (Exception ex)
            {
                RaltalinProGlobal.Write(new System.Diagnostics.StackTrace(true), "FileFormats.Header", "ReadValue - " + ex.Message);
            }
            return EncodeString(b).Trim();
        }
        
        /// <summary>
        /// Decodes a stored field by applying the scramble again, which undoes it because the
        /// transform is its own inverse. The result is then cut at the first NUL and after that at
        /// the first backspace.
        /// </summary>
        static string EncodeString(byte[] b)
        {            
            // ASCII decoding turns any byte above 0x7F into '?' before the unscramble, so only
            // bytes in the ASCII range round-trip unchanged.
            string value = ASCIIEncoding.ASCII.GetString(EncodeString(ASCIIEncoding.ASCII.GetString(b),b.Length));
            try
            {
                // When no NUL is present, IndexOf returns -1 and Substring(0, -1) throws
                // ArgumentOutOfRangeException. The empty catch then leaves value whole, and the
                // backspace cut below works the same way.
                value = value.Substring(0, value.IndexOf('\0'));
            }
            catch { }
            try
            {
                // A field of raw zeros, which the string overload returns for null, unscrambles to
                // 0x08 in every byte because each low nibble gains 8. Cutting at '\b' makes that
                // an empty string, which Trim alone would not do.
                value = value.Substring(0, value.IndexOf('\b'));
            }
            catch { }
            return value;
        }

        /// <summary>
        /// Builds a scrambled field of exactly length bytes. Characters keep only their low byte
        /// and are cut or zero-padded to length. The byte at i then swaps its low nibble with the
        /// byte at length-1-i, each gaining 8 modulo 16, and an odd middle byte swaps its own
        /// nibbles. Example: "V5.0" (56 35 2E 30) becomes 58 36 2D 3E, and running it again
        /// restores the input.
        /// </summary>
        static byte[] EncodeString(string s, int length)
        {
            if (s == null)
                return new byte[length];
            byte[] encArry = new byte[length];
            for (int i = 0; i < Math.Min(s.Length, encArry.Length); ++i)
                encArry[i] = (byte)s[i];

            for (int i = 0; i < encArry.Length / 2; i++)
            {
                int right = encArry[encArry.Length - 1 - i];
                int left = encArry[i];
                encArry[encArry.Length - 1 - i] = (byte)((right & 0xF0) | (((left & 0x0F) + 8) & 0x0F));
                encArry[i] = (byte)((((right & 0x0F) + 8) & 0x0F) | (left & 0xF0));
            }
            if (encArry.Length % 2 == 1)
            {
                encArry[encArry.Length / 2] = (byte)(((encArry[encArry.Length / 2] & 0x0F) << 4) | ((encArry[encArry.Length / 2] & 0xF0) >> 4));
            }
            byte[] trimmedArry = new byte[length];
            Array.Copy(encArry, trimmedArry, Math.Min(encArry.Length, trimmedArry.Length));
            return trimmedArry;
        }      
        #region Read/Write

        /// <summary>
        /// V4.5/V4.6, V4.8/V4.9 and V5.0–V5.2 share readers, and V4.7 has its own. Any other tag
        /// matches no case, so only the 4 tag bytes are consumed and amesdata is left unchanged.
        /// </summary>
        internal static void ParseHeader(ref BinaryReader header, ref FenveDor.RaltalinData amesdata)
        {
            byte[] bytetmp = new byte[4];
            header.Read(bytetmp, 0, 4);
            string Version = EncodeString(bytetmp);           
            switch (Version)
            {
                case "V4.5":
                    ReadHeader45(ref amesdata, ref header);
                    break;
                case "V4.6":
                    ReadHeader45(ref amesdata, ref header);
                    break;
                case "V4.7":
                    ReadHeader47(ref amesdata, ref header);
                    break;
                case "V4.8":
                    ReadHeader48(ref amesdata, ref header);
                    break;
                case "V4.9":
                    ReadHeader48(ref amesdata, ref header);
                    break;
                case "V5.0":
                    ReadHeader50(ref amesdata, ref header);
                    break;
                case "V5.1":
                    ReadHeader50(ref amesdata, ref header);
                    break;
                case "V5.2":
                    ReadHeader50(ref amesdata, ref header);
                    break;
            }
        }

        private static void ReadHeader45(ref RaltalinData ad, ref BinaryReader br)
        {
            ad.SerialNumber = ReadValue(ref br, 21);
            ad.Company = ReadValue(ref br, 25);
            ad.Operator = ReadValue(ref br, 25);
            ad.CertificationNumber = ReadValue(ref br, 20);
            ad.CertificationDate = ReadValue(ref br, 8);
            ad.District = ReadValue(ref br, 25);
            ad.Job = ReadValue(ref br, 7);
            ad.County = ReadValue(ref br, 3);
            ad.Division = ReadValue(ref br, 2);
            ad.Resident = ReadValue(ref br, 2);
            ad.Pavement = ReadValue(ref br, 21);
            ad.Lane = ReadValue(ref br, 10);
            ad.Route = ReadValue(ref br, 21);
            ad.Pass = ReadValue(ref br, 21);
            ad.Comments = ReadValue(ref br, 116);
            ad.Speeds.AddSpeed(0, 10);
            // Read only to advance; the calibration factor is the next 21 bytes.
            ReadValue(ref br, 21);
            ad.HorizontalCalFactor = Convert.ToDouble(ReadValue(ref br, 21));
            int hr = br.ReadByte();
            int mn = br.ReadByte();
            int sc = br.ReadByte();
            int mth = br.ReadByte();
            int day = br.ReadByte();
            int year = 2000;
            // TryParse sets year to 0 when it fails, so the 2000 from the declaration has to be
            // assigned again.
            if (!int.TryParse(ReadValue(ref br, 4), out year))
                year = 2000;
            ad.CollectedDateTime = new DateTime(year, mth, day, hr, mn, sc);
            ad.BeginningReference = Convert.ToDouble(ReadValue(ref br, 10));
            // Only 'N' gives a negative direction; any other byte, '-' included, counts as
            // positive.
            ad.CollectionDir = br.ReadByte() == 'N' ? CollectionDirection.Negative : CollectionDirection.Positive;            
            ad.PrePost = 16.25;
            ad.RequestedSampleRate = .25;
            ad.AnalogFilter = .3;
            ad.AnitAliasingFilter = 24;
        }

        /// <summary>
        /// Same as V4.5 plus a 3-character speed field, in whole km/h, after the comments: 392
        /// bytes after the tag, with the same uncaught failures.
        /// </summary>
        private static void ReadHeader47(ref RaltalinData ad, ref  BinaryReader br)
        {
            ad.SerialNumber = ReadValue(ref br, 21);
            ad.Company = ReadValue(ref br, 25);
            ad.Operator = ReadValue(ref br, 25);
            ad.CertificationNumber = ReadValue(ref br, 20);
            ad.CertificationDate = ReadValue(ref br, 8);
            ad.District = ReadValue(ref br, 25);
            ad.Job = ReadValue(ref br, 7);
            ad.County = ReadValue(ref br, 3);
            ad.Division = ReadValue(ref br, 2);
            ad.Resident = ReadValue(ref br, 2);
            ad.Pavement = ReadValue(ref br, 21);
            ad.Lane = ReadValue(ref br, 10);
            ad.Route = ReadValue(ref br, 21);
            ad.Pass = ReadValue(ref br, 21);
            ad.Comments = ReadValue(ref br, 116);
            ad.Speeds.AddSpeed(0, Convert.ToDouble(ReadValue(ref br, 3)) * Conversions.KPH_TO_MPH);
            ReadValue(ref br, 21);
            ad.HorizontalCalFactor = Convert.ToDouble(ReadValue(ref br, 21));
            int hr = br.ReadByte();
            int mn = br.ReadByte();
            int sc = br.ReadByte();
            int mth = br.ReadByte();
            int day = br.ReadByte();
            int year = 2000;
            if (!int.TryParse(ReadValue(ref br, 4), out year))
                year = 2000;
            ad.CollectedDateTime = new DateTime(year, mth, day, hr, mn, sc);
            ad.BeginningReference = Convert.ToDouble(ReadValue(ref br, 10));
            ad.CollectionDir = br.ReadByte() == 'N' ? CollectionDirection.Negative : CollectionDirection.Positive;            
            ad.PrePost = 16.25;
            ad.RequestedSampleRate = .25;
            if (ad.Speeds.Average < 20)
            {
                ad.AnalogFilter = .3;
                ad.AnitAliasingFilter = 24;
            }
            else
            {
                ad.AnalogFilter = .8;
                ad.AnitAliasingFilter = 132;
            }
        }

        /// <summary>
        /// Adds sample-spacing, analog-filter and pre/post fields (406 bytes after the tag) and
        /// gives each numeric parse a fallback. ReadValue consumes the bytes before parsing, so a
        /// bad field does not shift the later ones.
        /// </summary>
        private static void ReadHeader48(ref RaltalinData ad, ref BinaryReader br)
        {
            ad.SerialNumber = ReadValue(ref br, 21);
            ad.Company = ReadValue(ref br, 25);
            ad.Operator = ReadValue(ref br, 25);
            ad.CertificationNumber = ReadValue(ref br, 20);
            ad.CertificationDate = ReadValue(ref br, 8);
            ad.District = ReadValue(ref br, 25);
            ad.Job = ReadValue(ref br, 7);
            ad.County = ReadValue(ref br, 3);
            ad.Division = ReadValue(ref br, 2);
            ad.Resident = ReadValue(ref br, 2);
            ad.Pavement = ReadValue(ref br, 21);
            ad.Lane = ReadValue(ref br, 10);
            ad.Route = ReadValue(ref br, 21);
            ad.Pass = ReadValue(ref br, 21);
            ad.Comments = ReadValue(ref br, 116);

            try
            {
                ad.Speeds.AddSpeed(0, Convert.ToDouble(ReadValue(ref br, 3)) * Conversions.KPH_TO_MPH);
            }
            catch { ad.Speeds.AddSpeed(0, 10); }


            // The field holds a spacing and the rate is its reciprocal, e.g. "4" gives .25. A "0"
            // gives infinity rather than an exception.
            try { ad.RequestedSampleRate = 1 / Convert.ToDouble(ReadValue(ref br, 3)); }
            catch { ad.RequestedSampleRate = .25; }

            try { ad.AnalogFilter = Convert.ToDouble(ReadValue(ref br, 4)); }
            catch { ad.AnalogFilter = .3; }

            try { ad.PrePost = Convert.ToDouble(ReadValue(ref br, 7)); }
            catch { ad.PrePost = 300; }

            
            ReadValue(ref br, 21);
            try
            {
                ad.HorizontalCalFactor = Convert.ToDouble(ReadValue(ref br, 21));
                ad.HorizontalCalFactor = 80; //GPR spreadsheets encode this as max. Adjusting to LISA standard
            }
            catch
            {
                ad.HorizontalCalFactor = 80; //GPR spreadsheets encode this as max. Adjusting to LISA standard
            }
            try { 
                int hr = br.ReadByte();
                int mn = br.ReadByte();
                int sc = br.ReadByte();
                int mth = br.ReadByte();
                int day = br.ReadByte();
                int year = int.Parse(ReadValue(ref br, 4));
                // Any rejected value, such as month 0 or hour 24, leaves DateTime.MinValue.
                ad.CollectedDateTime = new DateTime(year, mth, day, hr, mn, sc);
            }
            catch { ad.CollectedDateTime = new DateTime(); }
            try { ad.BeginningReference = Convert.ToDouble(ReadValue(ref br, 10)); }
            catch { ad.BeginningReference = 0;}
            // This read is unguarded, so at end of stream it throws EndOfStreamException.
            ad.CollectionDir = br.ReadByte() == 'N' ? CollectionDirection.Negative : CollectionDirection.Positive;
            
            // Whichever branch runs, PrePost ends at 300 and RequestedSampleRate at .25, replacing
            // the values read above. Only the anti-aliasing filter follows speed: 24 below 20 and
            // 132 otherwise.
            if (ad.Speeds.Average < 20)
            {
                ad.PrePost = 300;
                ad.RequestedSampleRate = .25;
                ad.AnitAliasingFilter = 24;
            }
            else
            {
                ad.PrePost = 300;
                ad.RequestedSampleRate = .25;
                ad.AnitAliasingFilter = 132;
            }
        }

        /// <summary>
        /// Reads the layout BuildHeader writes, which adds a 10-byte model number after the serial
        /// (416 bytes after the tag). Each numeric field and each trailing raw read has its own
        /// fallback.
        /// </summary>
        private static void ReadHeader50(ref RaltalinData ad, ref BinaryReader ms)
        {
            ad.SerialNumber = ReadValue(ref ms, 21);
            ad.ModelNumber = ReadValue(ref ms, 10);
            ad.Company = ReadValue(ref ms, 25);
            ad.Operator = ReadValue(ref ms, 25);
            ad.CertificationNumber = ReadValue(ref ms, 20);
            ad.CertificationDate = ReadValue(ref ms, 8);
            ad.District = ReadValue(ref ms, 25);
            ad.Job = ReadValue(ref ms, 7);
            ad.County = ReadValue(ref ms, 3);
            ad.Division = ReadValue(ref ms, 2);
            ad.Resident = ReadValue(ref ms, 2);
            ad.Pavement = ReadValue(ref ms, 21);
            ad.Lane = ReadValue(ref ms, 10);
            ad.Route = ReadValue(ref ms, 21);
            ad.Pass = ReadValue(ref ms, 21);
            ad.Comments = ReadValue(ref ms, 116);
            try { ad.Speeds.AddSpeed(0, Convert.ToDouble(ReadValue(ref ms, 3)) * Conversions.KPH_TO_MPH); }
            catch { ad.Speeds.AddSpeed(0, 10); }

            try { ad.RequestedSampleRate = 1 / Convert.ToDouble(ReadValue(ref ms, 3)); }
            catch { ad.RequestedSampleRate = .25; }
            string _tmp;
            try
            {
                _tmp = ReadValue(ref ms, 4);
                ad.AnalogFilter = Convert.ToDouble(_tmp);
            }
            catch { ad.AnalogFilter = .3; }
            try {
                _tmp = ReadValue(ref ms, 7); 
                // A '?' is taken as the decimal point, so "12?5" parses as 12.5 under a '.'
                // culture; results above 1000 fall back to 300.
                _tmp = _tmp.Replace('?', '.');
                ad.PrePost = Convert.ToDouble(_tmp);
                if (ad.PrePost > 1000)
                    ad.PrePost = 300;
            }
            catch { ad.PrePost = 300; }

            ReadValue(ref ms, 21);
            try {
                ad.HorizontalCalFactor = Convert.ToDouble(ReadValue(ref ms, 21));
                ad.HorizontalCalFactor = 80; //GPR spreadsheets encode this as max. Adjusting to LISA standard
            }
            catch {
                ad.HorizontalCalFactor = 80; //GPR spreadsheets encode this as max. Adjusting to LISA standard
            }
            try {
                int hr = ms.ReadByte();
                int mn = ms.ReadByte();
                int sc = ms.ReadByte();
                int mth = ms.ReadByte();
                int day = ms.ReadByte();
                int year = int.Parse(ReadValue(ref ms, 4));
                ad.CollectedDateTime = new DateTime(year, mth, day, hr, mn, sc);
            }
            catch { ad.CollectedDateTime = new DateTime(2000,1,1,1,1,0); }
            // The reference is read before the direction byte because that is its place in the
            // stream, but it is parsed afterwards. t starts as '+', so a failed read gives a
            // positive direction.
            string tmp = "";
            byte  t = (byte)'+';
            try { tmp = ReadValue(ref ms, 10); }
            catch (Exception ex)
            {
                RaltalinProGlobal.Write(new System.Diagnostics.StackTrace(true), "FileFormats.Header", "ReadHeader50 - " + ex.Message);
            }
            try
            {
                t = ms.ReadByte();
            }
            catch (Exception ex)
            {
                RaltalinProGlobal.Write(new System.Diagnostics.StackTrace(true), "FileFormats.Header", "ReadHeader50 - " + ex.Message);
            }
            ad.CollectionDir = t == '-' ? CollectionDirection.Negative : CollectionDirection.Positive;

            // Every character other than a digit or minus sign is removed, so a decimal point is lost: "-12.5" becomes -125.
            try { ad.BeginningReference = Convert.ToDouble(Regex.Replace(tmp, "[^0-9-]", "")); }
            catch { ad.BeginningReference = 0; }
                     

            if (ad.Speeds.Average < 20)
            {
                ad.AnitAliasingFilter = 24;
            }
            else
            {
                ad.AnitAliasingFilter = 132;
            }
        }
               
        #endregion


        /// <summary>
        /// encodes the header in an Paver format LDF
        /// </summary>
        /// <returns>Array of bytes to append to a file</returns>
        internal static byte[] BuildHeader(RaltalinData RaltalinData, bool EnglishUnits)
        {
            // Spacing is the reciprocal of FeetPerTrigger: .25 feet gives 4, which ReadHeader50
            // turns back into a rate of .25.
            return BuildHeader(RaltalinData, EnglishUnits, 1d / RaltalinData.FeetPerTrigger);
        }

        /// <summary>
        /// encodes the header in an Paver format LDF
        /// </summary>
        /// <returns>Array of bytes to append to a file</returns>
        internal static byte[] BuildHeader(RaltalinData RaltalinData, bool EnglishUnits, double SampleSpacing)
        {
            // Writes the field order ReadHeader50 expects, always tagged V5.0, 420 bytes in all.
            // EncodeString cuts each value to its width without warning.
            MemoryStream ms = new MemoryStream();
            ms.Write(EncodeString("V5.0", 4), 0, 4);

            ms.Write(EncodeString(RaltalinData.SerialNumber, 21), 0, 21);
            ms.Write(EncodeString(RaltalinData.ModelNumber, 10), 0, 10);

            ms.Write(EncodeString(RaltalinData.Company, 25), 0, 25);
            ms.Write(EncodeString(RaltalinData.Operator, 25), 0, 25);
            ms.Write(EncodeString(RaltalinData.CertificationNumber, 20), 0, 20);
            ms.Write(EncodeString(RaltalinData.CertificationDate, 8), 0, 8);
            ms.Write(EncodeString(RaltalinData.District, 25), 0, 25);
            ms.Write(EncodeString(RaltalinData.Job, 7), 0, 7);
            ms.Write(EncodeString(RaltalinData.County, 3), 0, 3);
            ms.Write(EncodeString(RaltalinData.Division, 2), 0, 2);
            ms.Write(EncodeString(RaltalinData.Resident, 2), 0, 2);
            ms.Write(EncodeString(RaltalinData.Pavement, 21), 0, 21);
            ms.Write(EncodeString(RaltalinData.Lane, 10), 0, 10);
            ms.Write(EncodeString(RaltalinData.Route, 21), 0, 21);
            ms.Write(EncodeString(RaltalinData.Pass, 21), 0, 21);
            ms.Write(EncodeString(RaltalinData.Comments, 116), 0, 116);

            // Speed is written as whole km/h, truncated by the cast; an average of 0 or below
            // writes 10.
            ms.Write(EncodeString(Convert.ToString((int)(RaltalinData.Speeds.Average > 0 ? RaltalinData.Speeds.Average * Conversions.MPH_TO_KPH : 10)), 3), 0, 3);

            ms.Write(EncodeString(Convert.ToString((int)(SampleSpacing)), 3), 0, 3);

            // A value longer than 4 characters is cut, e.g. .125 is written as "0.12".
            if (RaltalinData.AnalogFilter > 0)
                ms.Write(EncodeString(Convert.ToString(RaltalinData.AnalogFilter), 4), 0, 4);
            else
                ms.Write(EncodeString(Convert.ToString(.1), 4), 0, 4);
            ms.Write(EncodeString(Convert.ToString((int)(RaltalinData.PrePost)), 7), 0, 7);

            // This first calibration field, which the readers skip, holds the integer part. The
            // guard keeps double.MaxValue out of the int cast, whose result is unspecified in C#
            // for an out-of-range double, and writes "0" instead.
            if (RaltalinData.HorizontalCalFactor != double.MaxValue)
                ms.Write(EncodeString(Convert.ToString((int)(RaltalinData.HorizontalCalFactor)), 21), 0, 21);
            else
                ms.Write(EncodeString(Convert.ToString(0), 21), 0, 21);

            ms.Write(EncodeString(Convert.ToString(RaltalinData.HorizontalCalFactor), 21), 0, 21);
            ms.WriteByte((byte)RaltalinData.CollectedDateTime.Hour);
            ms.WriteByte((byte)RaltalinData.CollectedDateTime.Minute);
            ms.WriteByte((byte)RaltalinData.CollectedDateTime.Second);
            ms.WriteByte((byte)RaltalinData.CollectedDateTime.Month);
            ms.WriteByte((byte)RaltalinData.CollectedDateTime.Day);
            ms.Write(EncodeString(Convert.ToString(RaltalinData.CollectedDateTime.Year), 4), 0, 4);

            // A forward analysis writes the reference unchanged; otherwise the far end is written.
            // For example, reference 100 and distance 50 give 150 for positive collection and 50
            // for negative, truncated to an int.
            int begin = (int)(RaltalinData.AnalysisDir == AnalysisDirection.Forward ? RaltalinData.BeginningReference : 
            RaltalinData.BeginningReference + (RaltalinData.CollectionDir == CollectionDirection.Positive ? RaltalinData.Distance : -RaltalinData.Distance));
            ms.Write(EncodeString(Convert.ToString(begin), 10), 0, 10);
            // '+' when the analysis start is not past its end, otherwise '-', which are the two
            // bytes ReadHeader50 maps to positive and negative.
            ms.WriteByte((byte)(RaltalinData.AnalysisStartDecimal <= RaltalinData.AnalysisEndDecimal ? '+' : '-'));
            ms.Position = 0;
            byte[] encodedBuffer = new byte[ms.Length];
            ms.Read(encodedBuffer, 0, encodedBuffer.Length);
            return encodedBuffer;
        }
    }
}
