/*
 * Reads and writes run packages stored as tar archives. Archive bundles files into a tar and
 * deletes each source file once it has been written. UnPack, PullTexture and Verification each
 * walk the entries of an existing archive, buffer each entry in a memory stream and act on its
 * file extension. UnPack rebuilds a RaltalinData from the header entry, then hands the data entry
 * to ParseData, which decodes a stream of five-byte frames into elevations, speeds, GPS points and
 * alarms. Errors are written to the global log instead of being thrown, so callers get whatever
 * was collected before a failure.
 */
using System;
using System.Collections.Generic;
using System.Diagnostics;
using System.IO;
using FenveDor;
using FileFormatsStorage.Checksum;
using FileFormatsStorage.LDF;
using FileFormatsStorage.Packets;
using FileFormatsStorage.Packets.SevenByte;
using FileFormatsStorage.Packets.SixteenByte;
using FileFormatsStorage.Tar;

namespace FileFormatsStorage.ADF
{
    /// <summary>
    /// Run phase tracked by ParseData. It starts at PRE_RUN, moves forward when a phase marker
    /// frame is read, and each sample is filed under the phase that is current when it arrives.
    /// </summary>
    internal enum State
    {
        START,
        PRE_RUN,
        COLLECTION,
        POST_RUN,
        STOP
    }

    class Package
    {
        /// <summary>
        /// Writes each file into a new tar at path under its bare file name, so directory parts are
        /// dropped. A file is deleted only after WriteEntry returns. If creating or writing its
        /// entry throws, the error is logged, the file stays on disk and the loop goes on with the
        /// next file.
        /// </summary>
        internal static void Archive(string path, string[] files)
        {
            // FileMode.Create truncates any archive already at path.
            var arc = TarArchive.CreateOutputTarArchive(new FileStream(path, FileMode.Create));

            foreach (var file in files)
            {
                try
                {
                    var entry = TarEntry.CreateEntryFromFile(file);
                    entry.Name = new FileInfo(file).Name;

                    arc.WriteEntry(entry, true);
                    new FileInfo(file).Delete();
                }
                catch (Exception e)
                {
                    RaltalinProGlobal.Write(new StackTrace(true), "FileFormats.Package", "Archive - " + e.Message);
                }
            }

            arc.Close();
        }

        /// <summary>
        /// Builds a RaltalinData from the package entries. A .hdr entry replaces the whole object,
        /// while .dat, .txr and .evt entries fill parts of it. Because the header replaces the
        /// object, it has to precede the other entries in the archive, or what they added is lost.
        /// Never throws: on any failure the error is logged and the object built so far is
        /// returned, which is a freshly constructed RaltalinData if no header was reached.
        /// </summary>
        internal static RaltalinData UnPack(string path)
        {
            var raltalin = new RaltalinData();

            try
            {
                var fs = new FileStream(path, FileMode.Open, FileAccess.Read);
                var tis = new TarInputStream(fs);
                var entry = new TarEntry(new TarHeader());

                do
                {
                    try
                    {
                        entry = tis.GetNextEntry();

                        // A null entry marks the end of the archive and ends the loop.
                        if (entry == null) break;

                        var ms = new MemoryStream();
                        // Each entry is buffered whole and rewound, so every deserializer reads it
                        // from its first byte.
                        tis.CopyEntryContents(ms);
                        ms.Seek(0L, SeekOrigin.Begin);

                        // Dispatch is by extension; entries with any other extension are buffered
                        // and dropped. ParseData reads profile resolutions, PreRunFeet,
                        // PostRunFeet and DistanceFeet from raltalin, so it depends on the header
                        // having been read first.
                        if (entry.Name.EndsWith(".hdr"))
                        {
                            raltalin = RaltalinData.Deserialize(ms);

                            // XOffset is set by side whatever the header held: -360 for eODS.LEFT
                            // and 360 for any other side.
                            if (raltalin.Profile_1 != null)
                                raltalin.Profile_1.XOffset = raltalin.Profile_1.ODS == eODS.LEFT ? -360 : 360;

                            if (raltalin.Profile_2 != null)
                                raltalin.Profile_2.XOffset = raltalin.Profile_2.ODS == eODS.LEFT ? -360 : 360;

                            // Converts line breaks to CRLF only when the text holds no carriage
                            // return at all, e.g. "a\nb" becomes "a\r\nb". Text that already
                            // contains \r is left alone, so existing \r\n pairs are not turned
                            // into \r\r\n.
                            if (!raltalin.Diagnostics.Contains("\r"))
                                raltalin.Diagnostics = raltalin.Diagnostics.Replace("\n", "\r\n");
                        }
                        else if (entry.Name.EndsWith(".dat"))
                            ParseData(ref raltalin, ms);
                        else if (entry.Name.EndsWith(".txr"))
                            raltalin.Textures.Add(new TextureDataMemory(ref raltalin, ms, TextureBridging.None, true));
                        else if (entry.Name.EndsWith(".evt"))
                            raltalin.Events = Events.Deserialize(ms);

                        ms.Close();

                    }
                    catch (Exception e)
                    {
                        // A failed entry ends the walk; later entries are not read, and the object
                        // keeps what the earlier entries supplied.
                        RaltalinProGlobal.Write(new StackTrace(true), "FileFormats.Package", "UnPack do - " + e.Message);
                        break;
                    }

                } while (entry != null);

                // The two closes are guarded separately, so a failure closing the tar stream still
                // lets the file stream be closed.
                try
                {
                    tis.Close();
                }
                catch (Exception e)
                {
                    RaltalinProGlobal.Write(new StackTrace(true), "FileFormats.Package", "UnPack tis.Close - " + e.Message);
                }

                try
                {
                    fs.Close();
                }
                catch (Exception e)
                {
                    RaltalinProGlobal.Write(new StackTrace(true), "FileFormats.Package", "UnPack fs.Close - " + e.Message);
                }
            }
            catch (Exception e)
            {
                // Reached when opening the file or creating the tar stream fails; the fresh
                // RaltalinData is returned.
                RaltalinProGlobal.Write(new StackTrace(true), "FileFormats.Package", "UnPack - " + e.Message);
            }

            return raltalin;
        }

        /// <summary>
        /// Copies the texture (.txr) entry of the package at amesdata.FilePath to outpath, preceded
        /// by the header that LDF.Header.BuildHeader makes from amesdata. The output file is opened
        /// with FileMode.Create for each .txr entry, so with several such entries only the last one
        /// remains in it. Errors are logged, not thrown.
        /// </summary>
        internal static void PullTexture(ref RaltalinData amesdata, string outpath)
        {
            try
            {
                var fs = new FileStream(amesdata.FilePath, FileMode.Open, FileAccess.Read);
                var tis = new TarInputStream(fs);
                var entry = new TarEntry(new TarHeader());

                do
                {
                    try
                    {
                        entry = tis.GetNextEntry();

                        var ms = new MemoryStream();
                        tis.CopyEntryContents(ms);
                        ms.Seek(0L, SeekOrigin.Begin);

                        if (entry.Name.EndsWith(".txr"))
                        {
                            var writer = new BinaryWriter(new FileStream(outpath, FileMode.Create, FileAccess.Write, FileShare.Write));
                            writer.Write(LDF.Header.BuildHeader(amesdata, true));

                            // Copied in 8 KB chunks, with the last Read returning the short
                            // remainder; e.g. 20000 bytes go out as 8192, 8192 and 3616.
                            var buffer = new byte[8192];
                            while (ms.Position < ms.Length)
                            {
                                var size = ms.Read(buffer, 0, buffer.Length);
                                writer.Write(buffer, 0, size);
                            }

                            // Closing the BinaryWriter also closes the FileStream it wraps, which
                            // releases outpath.
                            writer.Close();
                        }

                        ms.Close();

                    }
                    catch (Exception e)
                    {
                        RaltalinProGlobal.Write(new StackTrace(true), "FileFormats.Package", "PullTexture do - " + e.Message);
                        break;
                    }

                } while (entry != null);



                try
                {
                    tis.Close();
                }
                catch (Exception e)
                {
                    RaltalinProGlobal.Write(new StackTrace(true), "FileFormats.Package", "PullTexture tis.Close - " + e.Message);
                }

                try
                {
                    fs.Close();
                }
                catch (Exception e)
                {
                    RaltalinProGlobal.Write(new StackTrace(true), "FileFormats.Package", "PullTexture fs.Close - " + e.Message);
                }

            }
            catch (Exception e)
            {
                RaltalinProGlobal.Write(new StackTrace(true), "FileFormats.Package", "PullTexture - " + e.Message);
            }
        }

        /// <summary>
        /// Fills calculated with the CRC32 of the .hdr, .dat and .evt entries, and sets stored from
        /// the .chk entry. Texture entries are not checksummed. An entry missing from the archive
        /// leaves its calculated field as the caller made it. Without a .chk entry, stored keeps
        /// the value the caller passed, which RaltalinDataFile.Read treats as null to skip the
        /// comparison. Errors are logged and leave the fields filled so far.
        /// </summary>
        internal static void Verification(string path, ref IntegrityCheck calculated, ref IntegrityCheck stored)
        {
            try
            {
                var fs = new FileStream(path, FileMode.Open, FileAccess.Read);
                var tis = new TarInputStream(fs);
                var entry = new TarEntry(new TarHeader());

                do
                {
                    try
                    {
                        entry = tis.GetNextEntry();

                        var ms = new MemoryStream();
                        tis.CopyEntryContents(ms);
                        ms.Seek(0L, SeekOrigin.Begin);

                        if (entry.Name.EndsWith(".hdr"))
                            calculated.Header = Crc32.GetChecksum(ms);
                        else if (entry.Name.EndsWith(".dat"))
                            calculated.Data = Crc32.GetChecksum(ms);
                        else if (entry.Name.EndsWith(".evt"))
                            calculated.Events = Crc32.GetChecksum(ms);
                        else if (entry.Name.EndsWith(".chk"))
                            stored = IntegrityCheck.Deserialize(ms);

                        ms.Close();

                    }
                    catch (Exception e)
                    {
                        RaltalinProGlobal.Write(new StackTrace(true), "FileFormats.Package", "Verification do - " + e.Message);
                        break;
                    }

                } while (entry != null);

                try
                {
                    tis.Close();
                }
                catch (Exception e)
                {
                    RaltalinProGlobal.Write(new StackTrace(true), "FileFormats.Package", "Verification tis.Close - " + e.Message);
                }

                try
                {
                    fs.Close();
                }
                catch (Exception e)
                {
                    RaltalinProGlobal.Write(new StackTrace(true), "FileFormats.Package", "Verification fs.Close - " + e.Message);
                }
            }
            catch (Exception e)
            {
                RaltalinProGlobal.Write(new StackTrace(true), "FileFormats.Package", "Verification - " + e.Message);
            }
        }

        /// <summary>
        /// Decodes the .dat entry, a run of five-byte frames, each turned into a Sample and
        /// dispatched on its Identifier. Identifiers 10 and 15 switch the phase to collection and
        /// post-run. Identifiers 17, 33, 49, 65 and 81 are elevations for Profile_1 to Profile_5,
        /// and 1 is speed. Identifiers 209–212 and 213–220 build GPS points in two layouts.
        /// Identifiers 29–93 and 30–94 add gap and laser-bounce alarms. Any other identifier is
        /// skipped. Pre-run speeds are buffered and written after the loop.
        /// </summary>
        internal static void ParseData(ref RaltalinData amesdata, MemoryStream ms)
        {
            // Reused for every frame; each pass reads five bytes into it.
            var frame = new byte[5];
            var gpsPacket = new GPS();
            // Thirty-byte buffer for the newer GPS layout. Identifiers 213 to 219 each copy 4
            // bytes, at offsets 0, 4, … 24, and 220 copies the last 2 bytes at offset 28 and
            // completes the record.
            var gpsData = new byte[30];

            var currentState = State.PRE_RUN;
            // Taken from the left, right or centre profile, in that order; when none exists or its
            // resolution is zero, the default is used.
            var maxres = DefaultSamples.Standard_Profile_Resolution;// = 2^14 = 16384 = Normal
            if (amesdata.ProfileLeft != null)
                maxres = amesdata.ProfileLeft.Identifier.Resolution;
            else if (amesdata.ProfileRight != null)
                maxres = amesdata.ProfileRight.Identifier.Resolution;
            else if (amesdata.ProfileCenter != null)
                maxres = amesdata.ProfileCenter.Identifier.Resolution;

            if (maxres == 0)
                maxres = DefaultSamples.Standard_Profile_Resolution;// = 2^14 = 16384 = Normal
            //max resolution determined by first profile

            var spds = new List<double>();
            // Pre-run speeds and their locations, kept in step by index. They go into Speeds only
            // after the whole stream is read, with the locations shifted by offset.
            var spdloc = new List<double>();

            // firstRun and firstPost make each speed bridging step happen only once. setGGA and
            // setRMC do the same for flushing the saved pre-run GPS point and for taking the first
            // post-run GPS point.
            var firstRun = true;
            var firstPost = true;
            var setGGA = false;
            var setRMC = false;
            // Latest pre-run point in the newer GPS layout. Each newer point replaces it, and it
            // is added once, just before the first collection point.
            GPSPoint gps = null;

            try
            {
                var readsize = 5;

                while (ms.Position < ms.Length)
                {
                    try
                    {
                        // Each pass consumes one five-byte frame.
                        ms.Read(frame, 0, readsize);
                        var sample = new Sample(frame);

                        switch (sample.Identifier)
                        {
                            // Phase markers only change the state and store nothing. No frame
                            // moves the state back to PRE_RUN.
                            case 10:
                                currentState = State.COLLECTION;
                                break;
                            case 15:
                                currentState = State.POST_RUN;
                                break;

                            // Elevation for Profile_1, dropped if the header defined no such
                            // profile. A sample of another resolution is rebuilt from the same
                            // Data with maxres, so every sample is read at maxres. The value goes
                            // to Pre, Run or Post according to the current phase. Profiles 2 to 5
                            // below repeat this with identifiers 16 apart.
                            case 17:
                                if (amesdata.Profile_1 != null)
                                {
                                    if ((maxres != sample.Resolution))
                                        sample = new Sample(new SampleDescript(sample.Identifier, maxres), sample.Data);
                                    switch (currentState)
                                    {
                                        case State.PRE_RUN:
                                            amesdata.Profile_1.ElevationInch.Pre.Add(sample.Value);
                                            break;
                                        case State.COLLECTION:
                                            amesdata.Profile_1.ElevationInch.Run.Add(sample.Value);
                                            break;
                                        case State.POST_RUN:
                                            amesdata.Profile_1.ElevationInch.Post.Add(sample.Value);
                                            break;
                                    }
                                }
                                break;
                            case 33:
                                if (amesdata.Profile_2 != null)
                                {
                                    if ((maxres != sample.Resolution))
                                        sample = new Sample(new SampleDescript(sample.Identifier, maxres), sample.Data);
                                    switch (currentState)
                                    {
                                        case State.PRE_RUN:
                                            amesdata.Profile_2.ElevationInch.Pre.Add(sample.Value);
                                            break;
                                        case State.COLLECTION:
                                            amesdata.Profile_2.ElevationInch.Run.Add(sample.Value);
                                            break;
                                        case State.POST_RUN:
                                            amesdata.Profile_2.ElevationInch.Post.Add(sample.Value);
                                            break;
                                    }
                                }
                                break;
                            case 49:
                                if (amesdata.Profile_3 != null)
                                {
                                    if ((maxres != sample.Resolution))
                                        sample = new Sample(new SampleDescript(sample.Identifier, maxres), sample.Data);
                                    switch (currentState)
                                    {
                                        case State.PRE_RUN:
                                            amesdata.Profile_3.ElevationInch.Pre.Add(sample.Value);
                                            break;
                                        case State.COLLECTION:
                                            amesdata.Profile_3.ElevationInch.Run.Add(sample.Value);
                                            break;
                                        case State.POST_RUN:
                                            amesdata.Profile_3.ElevationInch.Post.Add(sample.Value);
                                            break;
                                    }
                                }
                                break;
                            case 65:
                                if (amesdata.Profile_4 != null)
                                {
                                    if ((maxres != sample.Resolution))
                                        sample = new Sample(new SampleDescript(sample.Identifier, maxres), sample.Data);
                                    switch (currentState)
                                    {
                                        case State.PRE_RUN:
                                            amesdata.Profile_4.ElevationInch.Pre.Add(sample.Value);
                                            break;
                                        case State.COLLECTION:
                                            amesdata.Profile_4.ElevationInch.Run.Add(sample.Value);
                                            break;
                                        case State.POST_RUN:
                                            amesdata.Profile_4.ElevationInch.Post.Add(sample.Value);
                                            break;
                                    }
                                }
                                break;
                            case 81:
                                if (amesdata.Profile_5 != null)
                                {
                                    if ((maxres != sample.Resolution))
                                        sample = new Sample(new SampleDescript(sample.Identifier, maxres), sample.Data);
                                    switch (currentState)
                                    {
                                        case State.PRE_RUN:
                                            amesdata.Profile_5.ElevationInch.Pre.Add(sample.Value);
                                            break;
                                        case State.COLLECTION:
                                            amesdata.Profile_5.ElevationInch.Run.Add(sample.Value);
                                            break;
                                        case State.POST_RUN:
                                            amesdata.Profile_5.ElevationInch.Post.Add(sample.Value);
                                            break;
                                    }
                                }
                                break;

                            // Speed samples are rebuilt at maxres in the same way as elevations.
                            case 1:
                                if ((maxres != sample.Resolution))
                                    sample = new Sample(new SampleDescript(sample.Identifier, maxres), sample.Data);
                                switch (currentState)
                                {
                                    case State.PRE_RUN:
                                        // Every pre-run speed gets the same location: the
                                        // PreRunFeet of the first existing left, right or centre
                                        // profile, or DistanceFeet when there is none.
                                        double loc;
                                        if (amesdata.ProfileLeft != null)
                                            loc = amesdata.ProfileLeft.PreRunFeet;
                                        else if (amesdata.ProfileRight != null)
                                            loc = amesdata.ProfileRight.PreRunFeet;
                                        else
                                            loc = amesdata.ProfileCenter != null ? amesdata.ProfileCenter.PreRunFeet : amesdata.DistanceFeet;

                                        spdloc.Add(loc);
                                        spds.Add(sample.Value);
                                        break;
                                    case State.COLLECTION:
                                        // On the first collection speed, the last pre-run speed,
                                        // when it is positive, is first added at location 0.0;
                                        // e.g. a pre-run ending at 30 mph adds 30 at 0.0 before
                                        // the first run value.
                                        if (firstRun && (spds.Count > 0) && (spds[spds.Count - 1] > 0))
                                        {
                                            amesdata.Speeds.AddSpeed(0.0, spds[spds.Count - 1]);
                                            firstRun = false;
                                        }

                                        // Placed at amesdata.DistanceFeet as it stands when the
                                        // frame is read.
                                        amesdata.Speeds.AddSpeed(amesdata.DistanceFeet, sample.Value);
                                        break;
                                    case State.POST_RUN:
                                        // The post-run location is the profile's PostRunFeet past
                                        // the run end; e.g. DistanceFeet 5280 and PostRunFeet 100
                                        // give 5380. With no profile it is DistanceFeet itself.
                                        if (amesdata.ProfileLeft != null)
                                            loc = amesdata.ProfileLeft.PostRunFeet + amesdata.DistanceFeet;
                                        else if (amesdata.ProfileRight != null)
                                            loc = amesdata.ProfileRight.PostRunFeet + amesdata.DistanceFeet;
                                        else
                                            loc = amesdata.ProfileCenter != null ? amesdata.ProfileCenter.PostRunFeet + amesdata.DistanceFeet : amesdata.DistanceFeet;

                                        amesdata.Speeds.AddPostSpeed(loc, sample.Value);
                                        // Once FirstPostRun is positive after a post speed has
                                        // been added, it is also appended to the run speeds at
                                        // that location, one time only.
                                        if (firstPost && (amesdata.Speeds.FirstPostRun > 0))
                                        {
                                            amesdata.Speeds.AddSpeed(loc, amesdata.Speeds.FirstPostRun);
                                            firstPost = false;
                                        }
                                        break;
                                }
                                break;

                            // Older GPS layout: four parts held on gpsPacket, and the fourth
                            // completes the record. A point is added only when DataSync holds.
                            // gpsPacket is never reset, so a part missing from one record keeps
                            // its previous value.
                            case 209:
                                gpsPacket.GPS1 = sample.Data;
                                break;
                            case 210:
                                gpsPacket.GPS2 = sample.Data;
                                break;
                            case 211:
                                gpsPacket.GPS3 = sample.Data;
                                break;
                            case 212:
                                gpsPacket.GPS4 = sample.Data;

                                if (gpsPacket.DataSync)
                                {
                                    var point = new GPSPoint();
                                    point.LatitudeDDM = gpsPacket.Latitude;
                                    point.LongitudeDDM = gpsPacket.Longitude;
                                    point.SpeedOverGroundMph = gpsPacket.SpeedOverGround;
                                    point.DateAndTime = gpsPacket.DateAndTime;
                                    point.Status = gpsPacket.Status;
                                    point.DistanceFeet = amesdata.DistanceFeet;

                                    amesdata.GPS.AddPoint(point);
                                }
                                break;

                            case 213:
                                Array.Copy(sample.Data, 0, gpsData, 0, 4);
                                break;
                            case 214:
                                Array.Copy(sample.Data, 0, gpsData, 4, 4);
                                break;
                            case 215:
                                Array.Copy(sample.Data, 0, gpsData, 8, 4);
                                break;
                            case 216:
                                Array.Copy(sample.Data, 0, gpsData, 12, 4);
                                break;
                            case 217:
                                Array.Copy(sample.Data, 0, gpsData, 16, 4);
                                break;
                            case 218:
                                Array.Copy(sample.Data, 0, gpsData, 20, 4);
                                break;
                            case 219:
                                Array.Copy(sample.Data, 0, gpsData, 24, 4);
                                break;
                            case 220:
                                Array.Copy(sample.Data, 0, gpsData, 28, 2);

                                // NewGPS decodes the 30-byte buffer, and np takes the current
                                // DistanceFeet.
                                var newer = new NewGPS();
                                newer.Data = gpsData;

                                var np = new GPSPoint();

                                np.DateAndTime = newer.DateAndTime;
                                np.LatitudeDDM = newer.Latitude;
                                np.LongitudeDDM = newer.Longitude;
                                np.SpeedOverGroundMph = newer.SpeedOverGround;
                                np.NewGPSFormat = true;
                                np.GGA = newer.GGA;
                                np.RMC = newer.RMC;
                                np.Status = newer.Status;
                                np.CourseOverGroundDegrees = newer.CourseOverGround;
                                np.ElevationMeters = newer.Elevation;
                                np.Geoid = newer.Geoid;
                                np.MagneticVariation = newer.MagneticVariation;
                                np.Satellites = newer.Satellites;
                                np.HDOP = newer.HDOP;
                                np.DistanceFeet = np.DistanceFeet = amesdata.DistanceFeet;

                                // Pre-run points are held, not added. During collection every
                                // point is added, after the saved pre-run point has been flushed
                                // once. Post-run keeps only its first point, placed 10 ft beyond
                                // DistanceFeet.
                                switch (currentState)
                                {
                                    case State.PRE_RUN:
                                        gps = np;
                                        break;
                                    case State.COLLECTION:
                                        if (!setGGA)
                                        {
                                            setGGA = true;

                                            if (gps != null)
                                                amesdata.GPS.AddPoint(gps);
                                        }
                                        np.DistanceFeet = np.DistanceFeet = amesdata.DistanceFeet;
                                        amesdata.GPS.AddPoint(np);
                                        break;
                                    case State.POST_RUN:
                                        if (!setRMC)
                                        {
                                            setRMC = true;

                                            np.DistanceFeet = np.DistanceFeet = amesdata.DistanceFeet + 10.0;
                                            amesdata.GPS.AddPoint(np);
                                        }
                                        break;
                                }

                                // A new buffer, so the next record's chunks are not written into
                                // the array handed to NewGPS; bytes the next record does not send
                                // stay zero.
                                gpsData = new byte[30];

                                break;

                            // Gap alarm at the current DistanceFeet. Identifiers run 29, 45, 61,
                            // 77 and 93 for Profile_1 to Profile_5, 16 apart like the elevation
                            // identifiers.
                            case 29:
                                if (amesdata.Profile_1 != null)
                                    amesdata.Profile_1.AddAlarm(ProfileAlarmSource.Gap, amesdata.DistanceFeet);
                                break;
                            case 45:
                                if (amesdata.Profile_2 != null)
                                    amesdata.Profile_2.AddAlarm(ProfileAlarmSource.Gap, amesdata.DistanceFeet);
                                break;
                            case 61:
                                if (amesdata.Profile_3 != null)
                                    amesdata.Profile_3.AddAlarm(ProfileAlarmSource.Gap, amesdata.DistanceFeet);
                                break;
                            case 77:
                                if (amesdata.Profile_4 != null)
                                    amesdata.Profile_4.AddAlarm(ProfileAlarmSource.Gap, amesdata.DistanceFeet);
                                break;
                            case 93:
                                if (amesdata.Profile_5 != null)
                                    amesdata.Profile_5.AddAlarm(ProfileAlarmSource.Gap, amesdata.DistanceFeet);
                                break;

                            // Laser-bounce alarms use 30, 46, 62, 78 and 94, one past each gap
                            // identifier.
                            case 30:
                                if (amesdata.Profile_1 != null)
                                    amesdata.Profile_1.AddAlarm(ProfileAlarmSource.LaserBounce, amesdata.DistanceFeet);
                                break;
                            case 46:
                                if (amesdata.Profile_2 != null)
                                    amesdata.Profile_2.AddAlarm(ProfileAlarmSource.LaserBounce, amesdata.DistanceFeet);
                                break;
                            case 62:
                                if (amesdata.Profile_3 != null)
                                    amesdata.Profile_3.AddAlarm(ProfileAlarmSource.LaserBounce, amesdata.DistanceFeet);
                                break;
                            case 78:
                                if (amesdata.Profile_4 != null)
                                    amesdata.Profile_4.AddAlarm(ProfileAlarmSource.LaserBounce, amesdata.DistanceFeet);
                                break;
                            case 94:
                                if (amesdata.Profile_5 != null)
                                    amesdata.Profile_5.AddAlarm(ProfileAlarmSource.LaserBounce, amesdata.DistanceFeet);
                                break;
                        }

                    }
                    catch (Exception e)
                    {
                        // A failed frame is logged and skipped, and the loop goes on with the next
                        // frame, unlike the entry loop in UnPack.
                        RaltalinProGlobal.Write(new StackTrace(true), "FileFormats.Package", "ParseData - " + e.Message);
                    }
                }

                // Makes pre-run locations relative. offset starts as the last buffered location
                // and is then replaced by the first existing profile's PreRunFeet. E.g. with a
                // left profile whose PreRunFeet is 50, every buffered location is 50, and each pre
                // speed lands at 0.
                double offset = 0;
                if (spdloc.Count > 0)
                    offset = spdloc[spdloc.Count - 1];

                if (amesdata.ProfileLeft != null)
                    offset = amesdata.ProfileLeft.PreRunFeet;
                else if (amesdata.ProfileRight != null)
                    offset = amesdata.ProfileRight.PreRunFeet;
                else if (amesdata.ProfileCenter != null)
                    offset = amesdata.ProfileCenter.PreRunFeet;

                for (var i = 0; i < spds.Count; i++)
                    amesdata.Speeds.AddPreSpeed(spdloc[i] - offset, spds[i]);

                // Moves the first entry of the run speeds to the last pre-run location minus
                // offset, which is 0 in the example above.
                amesdata.Speeds.CollectionValues[0].Location = spdloc[spdloc.Count - 1] - offset;
            }
            catch (Exception e)
            {
                // Logged; the frames already parsed stay in amesdata.
                RaltalinProGlobal.Write(new StackTrace(true), "FileFormats.Package", "ParseData2 - " + e.Message);
            }
        }
    }
}
