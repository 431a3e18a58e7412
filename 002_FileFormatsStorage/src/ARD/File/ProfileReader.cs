/*
 * Turns the byte stream of one profile segment of an ARD file into a Profile object, and can
 * combine two laser profiles with IMU pitch into an integrated slope profile. Read decodes a
 * length-prefixed header, copies its settings onto a new Profile, picks the lead-in padding, then
 * hands the stream (positioned after the header) to a ProfileReaderODS or ProfileReaderRTP routine
 * chosen by storage format. CombineSlope expects the two profiles in the RaltalinData to be filled
 * already. The remaining methods write diagnostic CSV files.
 */
using System;
using System.Collections.Generic;

using System.IO;
using System.Linq;
using Analysis.Profile;
using FenveDor;
using FileFormatsStorage.ARD.Header;
using Packets.DigitalNetworkModules;
using UnitsLib;

namespace FileFormatsStorage.ARD.File
{
    /// <summary>
    /// Provides tools to control the reading of information about profile segments in an ARD file.
    /// </summary>
    internal class ProfileReader
    {
        #region Methods
        /// <summary>
        /// Reads profile information from a byte stream.
        /// </summary>
        internal static Profile Read(eODS ods, MemoryStream ms, MetadataHeader meta, PrePostSettings pps, RaltalinData ad, double hpf_m, ValueOverrides vo, ImuData imu, TimeAcetometerHeightBuffer aux = null)
        {
            // The stream is rewound, so the header is always taken from offset zero whatever
            // position the caller left it at. The first two bytes hold the header length as a
            // UInt16 in machine byte order.
            ms.Seek(0, SeekOrigin.Begin);
            byte[] b = new byte[2];
            ms.Read(b, 0, 2);
            byte[] headData = new byte[BitConverter.ToUInt16(b, 0)];
            ms.Read(headData, 0, headData.Length);
            ProfileHeader head = ProfileHeader.Deserialize(headData, vo);

            // Unparsable header text falls back to a default instead of throwing: Undefined for
            // the attribute, GroundPenetrationRadar for the type.
            DeviceAttribute att = Enum.TryParse(head.EngineType, true, out att) ? att : DeviceAttribute.Undefined;
            DeviceType typ = Enum.TryParse(head.LaserType, true, out typ) ? typ : DeviceType.GroundPenetrationRadar;

            // The header stores counts per foot, so they are inverted here to get feet per unit.
            // For example, 4 triggers per foot gives a SampleSpacing of 0.25 ft. An asterisk on
            // the label marks a profile read with auxiliary time/height data.
            Profile profile = new Profile(ods)
            {
                Attribute = att,
                Type = typ,
                AntiAliasing = head.AntiAliasing,
                HorizontalCalibrationFactor = head.HorizontalCalibrationFactor,
                SampleRate = 1.0 / head.SamplesPerFoot,
                SampleSpacing = 1.0 / head.TriggersPerFoot,
                Label = (head.Label != null) ? head.Label + ((aux != null) ? "*" : "") : "",
                XOffset = head.XOffset,
                YOffset = head.YOffset,
                AccelerometerScale2G = head.AccelerometerScale2G,
                LaserZero = head.LaserZero,
                LaserScaleOneInch = head.LaserScaleOneInch,
                TriggerOffset = head.TriggerOffset,
                BiasInch = head.BiasInch
            };

            // A zero or negative filter value leaves the Profile's own default in place.
            if (head.AnalogFilter > 0) { profile.AnalogFilter = head.AnalogFilter; }

            // A mode not listed here leaves the padding fields at the Profile defaults.
            switch (pps.Mode)
            {
                case PrePostSettings.PrePostMode.File:
                    profile.PadPrePostRun = true;
                    profile.PrePostRun = head.LeadInLeadOutFeet;
                    break;
                case PrePostSettings.PrePostMode.User:
                    profile.PadPrePostRun = true;
                    // User mode takes the trim length in meters and stores it in feet.
                    profile.PrePostRun = pps.TrimMeters * Conversions.METERS_TO_FEET;
                    break;
                case PrePostSettings.PrePostMode.NoPadding:
                    profile.PadPrePostRun = false;
                    profile.PrePostRun = head.LeadInLeadOutFeet;
                    break;
            }

            // Each reader continues from the current stream position, right after the header, and
            // fills the profile and the RaltalinData passed by ref.
            switch (head.StorageFormat)
            {
                case PofileStorageFormat.Profile_Time:
                    // A true IntermediateStopAndGo override or any auxiliary buffer sends the data
                    // to the intermediate-time reader. A null override object counts as no
                    // override.
                    if (vo?.GetOverrideValude(OverrideKey.IntermediateStopAndGo, false) == true || aux != null)
                        { ProfileReaderODS.ReadIntermediateTime(meta, head, ref ad, ref profile, ref ms, hpf_m, imu, aux); }
                    else { ProfileReaderODS.ReadStandardTime(meta, head, ref ad, ref profile, ref ms); }
                    break;
                // The RTP formats always turn padding off, whatever mode the caller asked for, and
                // keep the header's lead-in length.
                case PofileStorageFormat.RTP:
                    pps = new PrePostSettings(PrePostSettings.PrePostMode.NoPadding, 0);
                    profile.PadPrePostRun = false;
                    profile.PrePostRun = head.LeadInLeadOutFeet;

                    // Files written by assembly version 2.6 or later use the standard layout, and
                    // older ones use the first RTP layout. The version text must parse as a
                    // System.Version or the constructor throws.
                    var ver1 = new System.Version(meta.AssemblyVersion);
                    var comp = new System.Version(2, 6);
                    if (ver1 >= comp) { ProfileReaderODS.ReadStandard(meta, head, ref ad, ref profile, ref ms); }
                    else { ProfileReaderRTP.ReadRtp1(meta, head, ref ad, ref profile, ref ms); }
                    break;
                case PofileStorageFormat.RTP_NetMod3:
                    pps = new PrePostSettings(PrePostSettings.PrePostMode.NoPadding, 0);
                    profile.PadPrePostRun = false;
                    profile.PrePostRun = head.LeadInLeadOutFeet;
                    ProfileReaderRTP.ReadRtp3(meta, head, ref ad, ref profile, ref ms);
                    break;
                case PofileStorageFormat.RTP_Time:
                    pps = new PrePostSettings(PrePostSettings.PrePostMode.NoPadding, 0);
                    profile.PadPrePostRun = false;
                    profile.PrePostRun = head.LeadInLeadOutFeet;
                    ProfileReaderRTP.ReadRtpTimeOriginal(meta, head, ref ad, ref profile, ref ms, hpf_m);
                    break;
                case PofileStorageFormat.Full:
                    ProfileReaderODS.ReadStandard(meta, head, ref ad, ref profile, ref ms);
                    break;
                default:
                    throw new StorageFormatNotSupportedException(head.StorageFormat);
            }

            return profile;
        }
        
        /// <summary>
        /// Builds a slope-integration profile from the two laser profiles, which must have the same
        /// layout, and the IMU pitch. It takes its settings from the first profile and places it
        /// midway between the two lateral offsets.
        /// </summary>
        internal static Profile CombineSlope(eODS ods, RaltalinData ad, ImuData imu, double hpf_m)
        {
            Profile p1 = ad.Profile_1;
            Profile p2 = ad.Profile_2;

            Profile c = new Profile(ods)
            {
                Attribute = p1.Attribute,
                Type = p1.Type,
                AntiAliasing = p1.AntiAliasing,
                HorizontalCalibrationFactor = p1.HorizontalCalibrationFactor,
                SampleRate = p1.SampleRate,
                SampleSpacing = p1.SampleSpacing,
                Label = "Slope Integration Profile",
                XOffset = 0,
                YOffset = (p1.YOffset + p2.YOffset) / 2,
                AccelerometerScale2G = p1.AccelerometerScale2G,
                LaserZero = p1.LaserZero,
                LaserScaleOneInch = p1.LaserScaleOneInch,
                TriggerOffset = p1.TriggerOffset,
                BiasInch = p1.BiasInch
            };
            if (p1.AnalogFilter > 0) { c.AnalogFilter = p1.AnalogFilter; }

            double[] x1 = p1.FullCollectionLocationsFeet;
            double[] y1 = p1.LaserInch.Full.ToArray();
            double[] x2 = p2.FullCollectionLocationsFeet;
            double[] y2 = p2.LaserInch.Full.ToArray();
            // Pitch samples are grouped by trigger number and averaged, so each trigger gives one
            // spline knot even when the IMU reported it several times.
            uint[] t1 = imu.Attitudes.Values.Select(x => x.Trigger).ToArray();
            double[] f1 = imu.Attitudes.Values.Select(x => x.Pitch).ToArray();

            Dictionary<double, List<double>> dict = new Dictionary<double, List<double>>();

            for (int i = 0; i < t1.Length; i++)
            {
                if (!dict.ContainsKey(t1[i])) { dict.Add(t1[i], new List<double>()); }
                dict[t1[i]].Add(f1[i]);
            }

            double[] x3 = dict.Keys.ToArray();
            double[] y3 = new double[x3.Length];
            for (int i = 0; i < x3.Length; i++) { y3[i] = dict[x3[i]].Average(); }

            List<double> lss_1 = new List<double>();
            List<double> lss_2 = new List<double>();
            List<double> lss_3 = new List<double>();
            // The lateral spacing between the two lasers, in feet. For example, offsets of 30 and
            // -30 inches give 5 ft.
            double trh = UnitConverter.Convert(p1.YOffset - p2.YOffset, LengthUnits.Inches, LengthUnits.Feet);
            double sum = 0;
            // Only indices present in both profiles are processed. x2 is used only for this
            // length.
            int n = Math.Min(x1.Length, x2.Length);
            // Converts a 0.54 ft shift into triggers. With a SampleSpacing of 0.25 ft, b is 2.16.
            double b = 0.54 / p1.SampleSpacing;
            Analysis.Interpolation.CubicSpline cs = new Analysis.Interpolation.CubicSpline(x3, y3, false);
            double[] f = new double[n];

            for (int i = 0; i < f.Length; i++)
            {
                // Each sample's pitch is the mean of the spline at the two ends of the shifted
                // trigger interval, i+b-1 and i+b.
                f[i] = (cs.Interpolate(i + b - 1) + cs.Interpolate(i + b)) / 2;
            }

            double sign = 1;
            for (int i = 0; i < n; i++)
            {
                // Samples within the first 10 ft feed the baselines. The first sample always
                // qualifies, so the averages never run on an empty list, and during those 10 ft
                // the baseline is a running mean.
                if (x1[i] - x1[0] <= 10)
                {
                    lss_1.Add(y1[i]);
                    lss_2.Add(y2[i]);
                    lss_3.Add(f[i]);
                }
                double m1 = y1[i] - lss_1.Average();
                double m2 = y2[i] - lss_2.Average();

                // The difference between the two lasers divided by their spacing gives the cross
                // slope. For example, 0.5 over 5 gives 0.1. The negated tangent of the pitch
                // change from its baseline is then added to it.
                double dif = (m1 - m2) / trh * sign;
                double dev = -Math.Tan((f[i] - lss_3.Average()) * Math.PI / 180d);
                double slp = dif + dev;
                // The slope is integrated over the trigger spacing and converted from feet to
                // inches, so sum is a cumulative elevation.
                sum -= slp * ad.FeetPerTrigger * Conversions.FEET_TO_INCHES * sign;
                // Indices before BeginTrigger go to Pre, indices through EndTrigger inclusive go
                // to Run, and the rest go to Post. The laser and accelerometer channels hold the
                // slope terms rather than raw readings.
                if (i < ad.BeginTrigger)
                {
                    c.ElevationInch.Pre.Add(sum);
                    c.LaserInch.Pre.Add(dif);
                    c.AccelerometerG.Pre.Add(dev);
                }
                else if (i <= ad.EndTrigger)
                {
                    c.ElevationInch.Run.Add(sum);
                    c.LaserInch.Run.Add(dif);
                    c.AccelerometerG.Run.Add(dev);
                }
                else
                {
                    c.ElevationInch.Post.Add(sum);
                    c.LaserInch.Post.Add(dif);
                    c.AccelerometerG.Post.Add(dev);
                }
            }

            // The cutoff is given in meters and converted to feet before filtering.
            if (hpf_m > 0) { c.HighPassFilter(hpf_m * Conversions.METERS_TO_FEET); }

            return c;
        }

        //For Debugging
        internal static void Export(eODS ods, MemoryStream ms, string path)
        {
            // Parses the header the same way Read does, with no overrides, and writes packets only
            // for Profile_Time storage. Other formats produce no file.
            ms.Seek(0, SeekOrigin.Begin);
            byte[] b = new byte[2];
            ms.Read(b, 0, 2);
            b = new byte[BitConverter.ToUInt16(b, 0)];
            ms.Read(b, 0, b.Length);
            ProfileHeader head = ProfileHeader.Deserialize(b, null);

            uint sequence = 0;
            if (head.StorageFormat == PofileStorageFormat.Profile_Time)
            { 
                StreamWriter sw = new StreamWriter(path);
                sw.WriteLine("Time(s),Trigger, Speed(mph),Laser(in),Accelerometer(in/s2)");
                // Packets are read as fixed-length records until the end of the stream. Each one
                // gets a sequence number starting at 1.
                b = new byte[TimeDomainProfilePacket.FileLength];
                try
                {
                    ushort sqnc = 0;
                    ulong time = 0;
                    int tr = 0;
                    while (ms.Position < ms.Length)
                    {
                        ms.Read(b, 0, b.Length);
                        TimeDomainProfilePacket pkt = new TimeDomainProfilePacket(b, ++sqnc);
                        if (pkt.IsValid)
                        {
                            // The trigger counter moves on only when the packet's long trigger
                            // sequence has reached the running count. The time index advances on
                            // every valid packet.
                            bool s = (pkt.LongTriggerSecquence >= sequence) ? true : false;
                            double tm = time / head.InternalSamplesPerSecond;

                            // Packets with a TriggerSequence of zero are counted but not written.
                            // Numbers use invariant formatting.
                            if (pkt.TriggerSequence > 0) { sw.WriteLine(FormattableString.Invariant($"{tm},{tr},{pkt.SpeedMph},{pkt.LaserInch},{pkt.AccelerometerInSec2}")); }

                            if (s) { tr++; sequence++; }
                            time++;
                        }
                    }
                    sw.Close();
                }
                catch { }
            }
        }

        /// <summary>
        /// Writes one row per collection location to the desktop, in a file named after the ARD
        /// file and the ODS. The Run lists must have at least as many entries as
        /// CollectionLocations.
        /// </summary>
        internal static void PrintRawLaser(RaltalinData ad, Profile p)
        {
            string desktopPath = Environment.GetFolderPath(Environment.SpecialFolder.Desktop);
            StreamWriter sw = new StreamWriter($"{desktopPath}\\{ad.FileName.Replace(".ard", "")}_{p.ODS.ToString()}.csv");
            sw.WriteLine("Locations,Speed (mph),Laser,Accelerometer");
            int n = p.CollectionLocations.Length;
            for (int i = 0; i < n; i++)
            {
                sw.WriteLine($"{p.CollectionLocations[i]},{p.SpeedMph.Run[i]},{p.LaserInch.Run[i]},{p.AccelerometerG.Run[i]}");
            }
            sw.Close();
        }

        internal static void PrintTimeDomain(string ardPath, eODS ods, List<double> laser, List<double> accl, List<double> temp)
        {
            // Writes next to the ARD file, with no header row, and stops at the shortest of the
            // three lists.
            StreamWriter sw = new StreamWriter($"{ardPath.Replace(".ard", "")}_{ods.ToString()}.csv");
            int n = Math.Min(Math.Min(laser.Count, accl.Count), temp.Count);
            for (int i = 0; i < n; i++)
            {
                sw.WriteLine($"{laser[i]},{accl[i]},{temp[i]}");
            }
            sw.Close();
        }
        #endregion
    }
}
