/*
 * Reads a comma-separated text file into a RaltalinData. The first three lines are split into
 * fields for the date, location, pavement, reference, equipment, wheel path and sample rate, and
 * the next two become the comments. The wheel path then decides how many profiles are created.
 * Every remaining line supplies one elevation sample per profile, plus an optional marker. Each
 * stage swallows its own exceptions, so a malformed file still returns a partly filled object
 * instead of throwing.
 */
using FileFormatsStorage.Tar;
using System;
using System.Collections.Generic;
using System.IO;
using FenveDor;

namespace FileFormatsStorage.ASCII
{
    internal class Pro
    {
        internal static RaltalinData Read(String path)
        {
            var retval = new RaltalinData();

            try
            {
                var sr = new StreamReader(path);

                var headers = new List<String>();

                try
                {
                    var header4 = sr.ReadLine();
                    headers.Add(header4);
                    String[] pieces = header4.Split(',');
                    // The date field is used only when it has exactly 8 characters: characters 0-1
                    // are the month, 2-3 the day and 4-7 the year.
                    if (pieces[1].Length == 8) { retval.CollectedDateTime = new DateTime(Convert.ToInt32(pieces[1].Substring(4, 4)), Convert.ToInt32(pieces[1].Substring(0, 2)), Convert.ToInt32(pieces[1].Substring(2, 2))); }
                    retval.District = pieces[2];
                    retval.County = pieces[3];
                    retval.Pavement = pieces[4];
                    try
                    {
                        // The reference is split on '+' or '-' and read as whole part plus
                        // hundredths, so "12+50" gives 12 + 50/100 = 12.5; a field without a
                        // separator throws and leaves the reference unset.
                        var refpieces = pieces[5].Split('+', '-');
                        retval.BeginningReference = Convert.ToDouble(refpieces[0]) + Convert.ToDouble(refpieces[1]) / 100.0;
                    }
                    catch (Exception e) { }
                }
                catch (Exception e) { }

                try
                {
                    var header2 = sr.ReadLine();
                    headers.Add(header2);
                    String[] pieces = header2.Split(',');
                    retval.ModelNumber = pieces[1];
                    retval.Company = pieces[2];
                    retval.Operator = pieces[3];
                    // Fields 4 and 5 of this line are skipped; a line with fewer than 8 fields
                    // stops at the first missing index and keeps the fields set before it.
                    retval.CertificationNumber = pieces[6];
                    retval.CertificationDate = pieces[7];
                }
                catch (Exception e) { }

                try
                {
                    var header3 = sr.ReadLine();
                    headers.Add(header3);
                    String[] pieces = header3.Split(',');
                    retval.WheelPath = pieces[2];
                    // The raw rate is divided by 12, so a value of 6 is stored as 0.5.
                    retval.RequestedSampleRate = Convert.ToDouble(pieces[3]) / 12.0;
                    var header5 = sr.ReadLine();
                    var header6 = sr.ReadLine();
                    headers.Add(header5);
                    headers.Add(header6);
                    // Lines four and five are joined with CRLF and kept only as comment text.
                    retval.Comments = header5 + "\r\n" + header6;
                    retval.HorizontalCalFactor = Int32.MaxValue;
                    retval.FilePath = path;
                    retval.CollectionDir = CollectionDirection.Positive;
                    retval.AnalysisStartDecimal = 0;
                    retval.AnalysisDir = AnalysisDirection.Forward;
                }
                catch (Exception e) { }

                //after header4, create the profiles and determine the sign
                retval.Profiles = new List<Profile>();
                // "L" and "R" each give one profile, with -3 or 3 as the eighth argument; any
                // other value, including an unset wheel path, gives two profiles (Profile with -3,
                // IPC with 3).
                if (retval.WheelPath == "L")
                {
                    retval.Profiles.Add(new Profile(eODS.Profile, DefaultSamples.Profile_1.Profile, retval.FeetPerTrigger, 0, 0, DeviceType.SystemDefined, DeviceAttribute.SystemDefined, -3, 0));
                }
                else if (retval.WheelPath == "R")
                {
                    retval.Profiles.Add(new Profile(eODS.Profile, DefaultSamples.Profile_1.Profile, retval.FeetPerTrigger, 0, 0, DeviceType.SystemDefined, DeviceAttribute.SystemDefined, 3, 0));
                }
                else
                {
                    retval.Profiles.Add(new Profile(eODS.Profile, DefaultSamples.Profile_1.Profile, retval.FeetPerTrigger, 0, 0, DeviceType.SystemDefined, DeviceAttribute.SystemDefined, -3, 0));
                    retval.Profiles.Add(new Profile(eODS.IPC, DefaultSamples.Profile_2.Profile, retval.FeetPerTrigger, 0, 0, DeviceType.SystemDefined, DeviceAttribute.SystemDefined, 3, 0));
                }


                // This is set again here because the header block above may have thrown before
                // reaching its own assignment.
                retval.HorizontalCalFactor = Int32.MaxValue;
                try
                {
                    // The try sits outside the loop, so one unparsable line ends reading and the
                    // rest of the file is ignored.
                    while (!sr.EndOfStream)
                    {
                        var d = sr.ReadLine();
                        var ds = d.Split(',');
                        // Data lines are also kept in the header list, so TexasProHeaders holds
                        // every line that was read.
                        headers.Add(d);
                        // A row needs one more column than there are profiles. Shorter rows are
                        // recorded but add no samples.
                        if (retval.Profiles.Count < ds.Length) // if we have live data
                        {
                            for (var i = 0; i < retval.Profiles.Count; i++)
                            {//we only want the data
                                // Values are divided by 1000, so a column of 1250 becomes 1.25.
                                retval.Profiles[i].ElevationInch.Run.Add(Convert.ToDouble(ds[i]) / 1000.0);
                            }
                            // The column just after the profile columns is an event flag: any text
                            // other than "0" adds a marker at the current Distance.
                            if (ds[retval.Profiles.Count] != "0") { retval.Events.AddMarker(new Marker(retval.Distance)); }
                        }
                    }
                }
                catch (Exception e) { }

                sr.Close();

                //remove any profides that we can't read
                for (var i = 0; i < retval.Profiles.Count; i++) { if (retval.Profiles[i] != null && retval.Profiles[i].ElevationInch.Run.Count == 0) { retval.Profiles[i] = null; } }

                retval.PrePost = 300; //doesn't seem to appear in the original software
                // Analysis runs from 0 to whatever Distance reports once all samples are loaded.
                retval.AnalysisEndDecimal = retval.Distance;

                //contains bizarre and superfluous information
                retval.TexasProHeaders = headers.ToArray();
            }
            catch (Exception e) { }

            return retval;
        }



    }
}
