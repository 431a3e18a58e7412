/*
 * Decodes a binary laser elevation file, plus its sibling track file if one exists, into a
 * RaltalinData holding elevation profiles, event markers, ignore ranges and marker comments. The
 * header is read first through Header.ParseHeader, and its values are copied into each profile.
 * Each 16-bit word is then decoded: the low 13 bits give an elevation sample and the top 3 bits
 * tag a marker or a speed-slice point. The samples are split into pre, run and post sections,
 * comments come from a companion events text file, and analysis range, anti-aliasing value,
 * reverse filtering and reference units are set last.
 */
using System;
using System.IO;
using System.Diagnostics;
using System.Runtime.InteropServices;
using FenveDor;
using System.Collections.Generic;

namespace FileFormatsStorage.LDF
{
    /// <summary>
    /// the class that contains load LDF Data.
    /// </summary>
    [ClassInterface(ClassInterfaceType.AutoDual), Guid("5b766758-de32-11db-8314-0800200c9a66")]
    class LaserDataFormat
    {
        // C# Implementation of LDF.cpp
        internal static RaltalinData Read(string filepath, bool dualtrack = true, bool english = true)
        {
            RaltalinData data = new RaltalinData();

            FileInfo filein = new FileInfo(filepath);
            BinaryReader readOne = new BinaryReader(new FileStream(filepath, FileMode.Open, FileAccess.Read, FileShare.Read));

            List<double> profile = new List<double>();
            ushort ldfdatapoint;
            int i = 0;
            // file slicing declarations
            double AnalogFilter = 500;
            int AntiAliasing = 0;

            // Dual-track mode holds only when the name starts with '1' or '2' and the file with
            // the other digit exists in the same directory; for example "1Road.ldf" pairs with
            // "2Road.ldf".
            if (dualtrack == true)
            {
                FileInfo fileInfo = new FileInfo(filepath);
                if (fileInfo.Name.StartsWith("1") == true)
                {
                    dualtrack = new FileInfo(filein.DirectoryName + "\\" + "2" + fileInfo.Name.Substring(1)).Exists;
                }
                else if (fileInfo.Name.StartsWith("2") == true)
                {
                    dualtrack = new FileInfo(filein.DirectoryName + "\\" + "1" + fileInfo.Name.Substring(1)).Exists;
                }
                else
                {
                    dualtrack = false;
                }
            }
            data.Profiles = new List<FenveDor.Profile>();
            // One profile slot per track, so there are two slots when the sibling file was found.
            for (int a = 0; a < (dualtrack ? 2 : 1); a++)
            {
                data.Profiles.Add(new FenveDor.Profile());
            }

            try
            {
                // A failed header parse is logged and reading goes on with whatever header values
                // the data object already holds.
                Header.ParseHeader(ref readOne, ref data);
            }
            catch (Exception E)
            {
                FenveDor.RaltalinProGlobal.Write(new StackTrace(true), "FileFormats.LaserDataFormat", "Read LDFHeader.ParseHeader - " + E.Message);
            }
            // save header input
            AnalogFilter = data.AnalogFilter;
            AntiAliasing = data.AnitAliasingFilter;


            // Each slot is replaced by a fresh Profile that carries the header settings; these
            // keep the header's anti-aliasing value even though the data-level value is
            // overwritten later.
            for (int a = 0; a < data.Profiles.Count; a++)
            {
                data.Profiles[a] = new FenveDor.Profile();
                data.Profiles[a].Label = "ODS " + (a + 1);
                data.Profiles[a].PrePostRun = data.PrePost;
                data.Profiles[a].HorizontalCalibrationFactor = data.HorizontalCalFactor;
                data.Profiles[a].SampleRate = data.RequestedSampleRate;
                data.Profiles[a].AnalogFilter = AnalogFilter;
                data.Profiles[a].AntiAliasing = AntiAliasing;
            }

            List<int> speeds = new List<int>();
            int count = 0;
            Ignore thenewignore = new Ignore();
            try
            {
                while (readOne.BaseStream.Position < readOne.BaseStream.Length)
                {
                    ldfdatapoint = readOne.ReadUInt16();
                    // The low 13 bits (0 to 8191) scale to about -20 to +20: for example 4096 /
                    // 204.8 - 20 = 0, and 8191 gives about 19.995.
                    profile.Add(((ldfdatapoint & 0x1FFF) / 204.8) - 20.0);

                    // Tags 0x2000 to 0x8000 mean the next word is a marker value, so it is read
                    // here and is not counted as a sample.
                    if (((ldfdatapoint & 0xE000) == 0x2000 ||
                        (ldfdatapoint & 0xE000) == 0x4000 ||
                        (ldfdatapoint & 0xE000) == 0x6000 ||
                        (ldfdatapoint & 0xE000) == 0x8000))
                    {
                        // Marker positions are relative to the run start: count 500, sample rate
                        // 0.25 and PrePost 100 give 500 * 0.25 - 100 = 25, so markers in the pre
                        // section come out negative.
                        data.Events.AddMarker(new Marker((count * data.Profiles[0].SampleRate - data.PrePost), readOne.ReadUInt16()));
                    }

                    // Tag 0xA000 records the sample index; these indices are grouped into ignore
                    // ranges below.
                    if ((ldfdatapoint & 0xE000) == 0xA000)
                    {
                        speeds.Add(count);
                    }

                    count++;
                }
                readOne.Close();
            }
            catch (System.Exception E)
            {
                FenveDor.RaltalinProGlobal.Write(new StackTrace(true), "FileFormats.LaserDataFormat", "Read2 - " + E.Message);
            }

            // slices
            if (speeds.Count > 0)
            {
                thenewignore.StartingPointFt = speeds[0] * data.RequestedSampleRate - data.PrePost;
            }

            for (i = 1; i < speeds.Count; i++)
            {
                // A gap of more than 4 samples closes the current range and opens a new one:
                // indices 10, 11, 12, 20 give one range from 10 to 12 and a second that starts and
                // ends at 20.
                if ((speeds[i] - speeds[i - 1]) > 4)
                {
                    thenewignore.StoppingPointFt = speeds[i - 1] * data.RequestedSampleRate - data.PrePost;
                    data.Events.AddIgnore(thenewignore, true);
                    thenewignore = new Ignore();
                    thenewignore.StartingPointFt = speeds[i] * data.RequestedSampleRate - data.PrePost;
                }
            }

            if (speeds.Count > 0)
            {
                thenewignore.StoppingPointFt = speeds[speeds.Count - 1] * data.RequestedSampleRate - data.PrePost;
                data.Events.AddIgnore(thenewignore, true);
            }

            try
            {
                // The sample count of each of pre and post is n = (int)(PrePost / SampleRate), for
                // example 100 / 0.25 = 400. With 2000 samples, Pre takes the first 400, Run the
                // middle 1200 and Post the last 400. Fewer than 2n samples makes a negative array
                // size, which throws, is logged, and leaves the sections unset.
                double[] section = new double[(int)(data.PrePost / data.Profiles[0].SampleRate)];
                Array.Copy(profile.ToArray(), section, section.Length);
                data.Profiles[0].ElevationInch.Pre = new List<double>(section);

                section = new double[profile.Count - (2 * ((int)(data.PrePost / data.Profiles[0].SampleRate)))];
                Array.Copy(profile.ToArray(), ((int)(data.PrePost / data.Profiles[0].SampleRate)), section, 0, section.Length);
                data.Profiles[0].ElevationInch.Run = new List<double>(section);

                section = new double[(int)(data.PrePost / data.Profiles[0].SampleRate)];
                Array.Copy(profile.ToArray(), profile.Count - ((int)(data.PrePost / data.Profiles[0].SampleRate)), section, 0, section.Length);
                data.Profiles[0].ElevationInch.Post = new List<double>(section);
                data.Profiles[0].Identifier.Identifier = DefaultSamples.Profile_1.Profile.Identifier;
            }
            catch (System.Exception E)
            {
                FenveDor.RaltalinProGlobal.Write(new StackTrace(true), "FileFormats.LaserDataFormat", "Read3 - " + E.Message);
            }

            // Closes the reader again in case the decode loop threw before its own Close.
            readOne.Close();

            if (dualtrack == true)
            {
                string filenametwo = filein.Name;
                if (filein.Name.StartsWith("1") == true)
                {
                    filenametwo = "2" + filenametwo.Substring(1);
                }
                else if (filein.Name.StartsWith("2") == true)
                {
                    filenametwo = "1" + filenametwo.Substring(1);
                }

                // The sibling's header is parsed into a throwaway object only to move the stream
                // past it; slicing below still uses the first file's PrePost and this profile's
                // sample rate.
                readOne = new BinaryReader(new FileStream(filein.DirectoryName + "\\" + filenametwo, FileMode.Open, FileAccess.Read, FileShare.Read));
                RaltalinData data2 = new RaltalinData();
                Header.ParseHeader(ref readOne, ref data2);

                profile.Clear();

                while (readOne.BaseStream.Position < readOne.BaseStream.Length)
                {
                    // stop short of EOF
                    ldfdatapoint = readOne.ReadUInt16();

                    profile.Add(((ldfdatapoint & 0x1FFF) / 204.8) - 20.0);

                    if ((ldfdatapoint & 0xE000) == 0x2000 ||
                        (ldfdatapoint & 0xE000) == 0x4000 ||
                        (ldfdatapoint & 0xE000) == 0x6000 ||
                        (ldfdatapoint & 0xE000) == 0x8000)
                    {
                        // Marker values in the sibling are read only to skip them; markers come
                        // from the first file alone.
                        readOne.ReadUInt16();
                    }
                }
                readOne.Close();

                try
                {
                    double[] section = new double[(int)(data.PrePost / data.Profiles[1].SampleRate)];
                    Array.Copy(profile.ToArray(), section, section.Length);
                    data.Profiles[1].ElevationInch.Pre = new List<double>(section);

                    section = new double[profile.Count - (2 * ((int)(data.PrePost / data.Profiles[1].SampleRate)))];
                    Array.Copy(profile.ToArray(), ((int)(data.PrePost / data.Profiles[1].SampleRate)), section, 0, section.Length);
                    data.Profiles[1].ElevationInch.Run = new List<double>(section);

                    section = new double[(int)(data.PrePost / data.Profiles[1].SampleRate)];
                    Array.Copy(profile.ToArray(), profile.Count - ((int)(data.PrePost / data.Profiles[1].SampleRate)), section, 0, section.Length);
                    data.Profiles[1].ElevationInch.Post = new List<double>(section);
                    data.Profiles[1].Identifier.Identifier = DefaultSamples.Profile_2.Profile.Identifier;
                }
                catch (System.Exception E)
                {
                    FenveDor.RaltalinProGlobal.Write(new StackTrace(true), "FileFormats.LaserDataFormat", "Read4 - " + E.Message);
                }
            }

            // and comment swapping
            string eventsname = filein.Name.TrimStart(new char[] { '1', '2' }).ToLower().Replace(".ldf", ".EVN");
            // The events name drops any leading '1'/'2' digits, lowercases the whole name and
            // swaps ".ldf" for ".EVN", so "1Road.LDF" becomes "road.EVN".
            FileInfo eventsfile = new FileInfo(filein.DirectoryName + "\\" + eventsname);
            if (eventsfile.Exists)
            {
                try
                {
                    // read in all the crap...
                    System.IO.StreamReader sr = new System.IO.StreamReader(eventsfile.FullName);
                    string sreventsFile = sr.ReadToEnd();
                    sr.Close();

                    // Comments are fixed 25-character records, one per marker in order, and the
                    // loop stops at the first of the two that runs out. A short final record makes
                    // Substring throw, and the empty catch ends the loop while keeping the
                    // comments set so far.
                    for (int s = 0; (s < data.Events.MarkerValues.Length) && ((s * 25) < sreventsFile.Length); s++)
                    {
                        // Every character that is not a letter or digit becomes a space, and the
                        // result is trimmed at both ends.
                        data.Events.MarkerValues[s].Comment = System.Text.RegularExpressions.Regex.Replace(sreventsFile.Substring(s * 25, 25), "[^a-z0-9]", " ", System.Text.RegularExpressions.RegexOptions.IgnoreCase);
                        data.Events.MarkerValues[s].Comment = data.Events.MarkerValues[s].Comment.TrimStart(new char[] { ' ' }).TrimEnd(new char[] { ' ' });
                    }
                }
                catch
                {
                }
            }

            data.AnalysisStartDecimal = data.BeginningReference;
            // The end point moves from BeginningReference by Distance in the collection direction:
            // start 1000 and distance 500 give 1500 when positive and 500 otherwise, truncated to
            // int.
            data.AnalysisEndDecimal = (int)(data.BeginningReference + ((data.CollectionDir == CollectionDirection.Positive) ? data.Distance : -data.Distance));

            data.FilePath = filepath;

            // other anti-aliasing filer?? 
            if (data.Speeds.Average < 20.0)
            {
                data.AnitAliasingFilter = 24;
            }
            else
            {
                data.AnitAliasingFilter = 132;
            }

            for (int k = 0; k < data.Profiles.Count; k++)
            {
                if (data.Profiles[k] != null)
                {
                    data.Profiles[k].ReverseFilterData(data.Speeds.Average, ProfilerType.LaserThreeFoot); // ARAN Ignored due to this being specific for an LDF
                }
            }

            try
            {
                // The flag picks Yards when true and Miles when false; a failure is logged and the
                // units are left unchanged.
                data.ReferenceUnits = (english == true) ? UnitsLib.LengthUnits.Yards : UnitsLib.LengthUnits.Miles;
            }
            catch (Exception E)
            {
                FenveDor.RaltalinProGlobal.Write(new StackTrace(true), "FileFormats.LaserDataFormat", "Read5 - " + E.Message);
            }

            return data;
        }
    }
}
