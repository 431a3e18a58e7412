/*
 * Loads a run package from disk. It checks the entry checksums against the stored ones, unpacks
 * the package and brackets it with start and end markers. It then either applies the reverse
 * filter or gives every profile the average speed. It optionally turns slow sections into ignores
 * and finally syncs the run to the analysis direction.
 */
using System;
using System.Diagnostics;
using System.IO;
using System.Linq;
using System.Runtime.InteropServices;
using FenveDor;
using FileFormatsStorage.Checksum;

namespace FileFormatsStorage.ADF
{
    [Guid("569EF371-4CF2-4e15-891F-C52495ABF02E")]
    internal class RaltalinDataFile
    {
        /// <exception cref="Exception"><c>Exception</c>.</exception>
        internal static RaltalinData Read(string path)
        {
            // Defaults: reverse filter on, no low-speed cutoff.
            return Read(path, true, 0D);
        }

        /// <exception cref="Exception"><c>Exception</c>.</exception>
        internal static RaltalinData Read(string path, bool applyreversefilter, double lowSpeedCutoffMph = 0D)
        {
            var amesdata = new RaltalinData();
            // A missing file is both logged and thrown.
            if (!new FileInfo(path).Exists)
            {
                RaltalinProGlobal.Write(new StackTrace(true), "FileFormats.RaltalinDataFile.Read ", path + " does not exist.");
                throw new Exception(path + " does not exist.");
            }

            // A package whose .chk entry disagrees with the checksums of its entries is refused.
            IntegrityCheck calculated = new IntegrityCheck(), stored = null;
            ReadCrc(path, ref calculated, ref stored);
            // A package without a .chk entry leaves stored null, and the comparison is skipped.
            if (stored != null && !calculated.Matches(stored))
                throw new Exception(path + " failed its integrity check.");

            // Unpacking is serialized across threads by locking on the RaltalinData type.
            lock (typeof(RaltalinData))
                amesdata = Package.UnPack(path);

            amesdata.FilePath = path;
            // Begin at 0 and End at DistanceFeet bracket the run before TrimMarkers clips the
            // markers to that range.
            amesdata.Events.AddMarker(new Marker {LocationFeetFromStart = 0, TypeCode = (ushort)EventType.Begin, Description = "Start of Run"});
            amesdata.Events.AddMarker(new Marker {LocationFeetFromStart = amesdata.DistanceFeet, TypeCode = (ushort)EventType.End, Description = "End of Run"});

            amesdata.Events.SortIgnores();
            amesdata.Events.TrimMarkers(0, amesdata.DistanceFeet);

            // A version string starting with "6" skips the reverse filter even when it is
            // requested; the profiles then just take the average speed.
            var v6 = (amesdata.Version != null) && amesdata.Version.StartsWith("6");

            if (applyreversefilter && !v6)
            {
                //##Reverse Filter##
                amesdata.ApplyReverseFilter();
                //##Reverse Filter##
            }
            else
            {
                foreach (var prof in amesdata.Profiles)
                {
                    if (prof != null)
                        prof.Speed = amesdata.Speeds.Average;
                }
            }

            // Sections slower than the cutoff become ignores; a section still open at the end
            // is dropped.
            if (lowSpeedCutoffMph > 0)
            {
                var ignore = new Ignore();
                var vals = amesdata.Speeds.CollectionValues.ToArray();
                for (var i = 0; i < vals.Length; i++)
                {
                    // Example with a cutoff of 5 mph: speeds 10, 3, 2 and 8 at 100, 200, 300 and
                    // 400 ft give one ignore from 200 to 400 ft. A speed exactly at the cutoff
                    // neither opens nor closes a section. The code treats a negative
                    // StartingPointFt as no open section.
                    if ((vals[i].SpeedMPH < lowSpeedCutoffMph) && (ignore.StartingPointFt < 0))
                        ignore.StartingPointFt = vals[i].Location;
                    else if ((vals[i].SpeedMPH > lowSpeedCutoffMph) && (ignore.StartingPointFt >= 0))
                    {
                        ignore.StoppingPointFt = vals[i].Location;
                        amesdata.Events.AddIgnore(ignore, true);
                        ignore = new Ignore();
                    }
                }
            }

            amesdata.SyncToAnalysisDirection();

            return amesdata;
        }

        private static void ReadCrc(string path, ref IntegrityCheck calculated, ref IntegrityCheck stored)
        {
            Package.Verification(path, ref calculated, ref stored);
        }
    }
}
