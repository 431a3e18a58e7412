/*
 * Single entry point for loading run files. It checks that the file exists, picks a reader from
 * the lower-cased extension (.ard, .adf, .ldf, .pro) and turns reader exceptions into READ_RESULT
 * codes. It also offers GPS extraction for .ard files, delegates export, and lists the distinct
 * extensions of the entries in a tar archive.
 */
using System;
using System.Collections.Generic;
using System.IO;
using FenveDor;
using FileFormatsStorage.ARD;
using FileFormatsStorage.ASCII;
using FileFormatsStorage.LDF;
using Packets.DigitalNetworkModules;

namespace FileFormatsStorage
{
    public class StoredData
    {
        /// <summary>
        /// Options passed only to the .ard reader; the other formats ignore them.
        /// </summary>
        public class RunFileReaderArguments
        {
            public PrePostSettings PrePost = PrePostSettings.Default;
            public Boolean ApplyReverseFilter = true;
            public Boolean AddGpsDropoutEvents = false;
            public Double IgnoreSlowMph = 0.0;
            public Double IgnoreFtFromStop = 0.0;
            public Double ProfileHigPassFilterMeters = 0.0;
            /// <summary>
            /// IgnoreFtFromStop is not set here and keeps its field default of 0.
            /// </summary>
            public static RunFileReaderArguments Default = new RunFileReaderArguments
            {
                PrePost = PrePostSettings.Default,
                ApplyReverseFilter = true,
                AddGpsDropoutEvents = false,
                IgnoreSlowMph = 0,
                ProfileHigPassFilterMeters = 0
            };
        }

        public enum READ_RESULT
        {
            Successful,
            IllegalPath,
            InvalidExtension,
            Error,
            NotSupported
        }

        /// <summary>
        /// The result code is discarded, so callers cannot tell a failed read from an empty run: on
        /// failure they get the blank object that TryRead created.
        /// </summary>
        public static RaltalinData Read(String path, RunFileReaderArguments args = null, params ARD.Header.ValueOverride[] vo)
        {
            RaltalinData ad = new RaltalinData();

            TryRead(path, out ad, args, vo);

            return ad;
        }

        /// <summary>
        /// ad is assigned first, so it is never null on return even when the path is rejected or a
        /// reader throws.
        /// </summary>
        public static READ_RESULT TryRead(String path, out RaltalinData ad, RunFileReaderArguments args = null, params ARD.Header.ValueOverride[] vo)
        {
            ad = new RaltalinData();

            try
            {
                FileInfo fInfo = new FileInfo(path);
                if (!fInfo.Exists) return READ_RESULT.IllegalPath;
                switch (fInfo.Extension.ToLower())
                {
                    case ".ard":
                        // Only the .ard reader receives args and the value overrides.
                        ad = RaltalinRunData.Read(path, args, vo);
                        break;
                    case ".adf":
                        ad = ADF.RaltalinDataFile.Read(path);
                        break;
                    case ".ldf":
                        ad = LaserDataFormat.Read(path, true, true);
                        break;
                    case ".pro":
                        // Pro.Read handles its own exceptions, so malformed content in a .pro file
                        // does not come back as Error.
                        ad = Pro.Read(path);
                        break;
                    default:
                        return READ_RESULT.InvalidExtension;
                }
            }
            catch (StorageFormatNotSupportedException snse)
            {
                return READ_RESULT.NotSupported;
            }
            catch (ArgumentException ae)
            {
                return READ_RESULT.IllegalPath;
            }
            catch (Exception e)
            {
                return READ_RESULT.Error;
            }

            return READ_RESULT.Successful;
        }

        public static READ_RESULT TryReadGPS(String path, out GpsPacket6[] g)
        {
            // g starts as an empty array, so callers get an empty array rather than null on every
            // failure path.
            g = new GpsPacket6[] {};
            try
            {
                FileInfo fInfo = new FileInfo(path);
                if (!fInfo.Exists) return READ_RESULT.IllegalPath;
                // Only .ard files carry GPS data here; any other extension returns
                // InvalidExtension.
                switch (fInfo.Extension.ToLower())
                {
                    case ".ard":
                        ARD.File.GpsReader.Read(path, out g);
                        break;
                    default:
                        return READ_RESULT.InvalidExtension;
                }
            }
            catch (StorageFormatNotSupportedException snse)
            {
                return READ_RESULT.NotSupported;
            }
            catch (ArgumentException ae)
            {
                return READ_RESULT.IllegalPath;
            }
            catch (Exception e)
            {
                return READ_RESULT.Error;
            }

            return READ_RESULT.Successful;
        }

        public static void Export(String path, String[] exts)
        {
            RaltalinRunData.Export(path, exts);
        }

        public static String[] GetIncludedExtensions(String path)
        {
            List<String> retval = new List<string>();
            //reads the file as a tar archive and collects the extensions of its entries.
            try
            {
                using (var inStream = new FileStream(path, FileMode.Open, FileAccess.Read))
                {
                    var tarIn = new Tar.TarInputStream(inStream);
                    var tarEntry = new Tar.TarEntry(new Tar.TarHeader());
                    while (true)
                    {
                        // Any error while reading an entry ends the scan but keeps the extensions
                        // collected so far; if the file cannot be opened at all, the result is an
                        // empty array.
                        try
                        {
                            tarEntry = tarIn.GetNextEntry();
                            if (tarEntry == null){ break; }
                            var x = GetExtension(tarEntry.Name);
                            // Duplicates are skipped, so each extension appears once, in the order
                            // first seen.
                            if (!retval.Contains(x)) { retval.Add(x); }
                        }
                        catch (Exception e){ break; }
                    }
                }
            }
            catch
            {  }
            return retval.ToArray();
        }

        private static String GetExtension(String path)
        {
            var retval = "";
            var i = path.LastIndexOf('.');
            // The check i > 0 means a name with no dot, or with only a leading dot, yields "";
            // "run.ARD" gives ".ard".
            if (i > 0) { retval = path.Substring(i).ToLower(); }
            return retval;
        }
    }
}
