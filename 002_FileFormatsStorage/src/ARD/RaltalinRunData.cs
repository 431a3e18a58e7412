/*
 * Loads a run archive, which is a tar file whose entries are told apart by file extension, into a
 * RaltalinData object, and can also dump some of its entries to CSV files or return one entry as a
 * stream. Every entry point first walks the tar once and records where each extension's data
 * starts and how long it is, keeping only the first entry seen for each extension. Loading then
 * reads these entries in a fixed order, because later readers take values that earlier ones set on
 * the shared RaltalinData, MetadataHeader and ValueOverrides objects. After that it builds begin,
 * end, legacy and ignore markers, can shift events by the DMI delay, and can add ignores over slow
 * stretches. Most errors are written to the console and loading goes on, so callers may get a
 * partly filled object rather than an exception.
 */
using System;
using System.Collections.Generic;
using System.Linq;

using System.Diagnostics;
using System.IO;

using FenveDor;
using UnitsLib;
using static FileFormatsStorage.StoredData;
using System.Text.RegularExpressions;

using FileFormatsStorage.ARD.File;
using FileFormatsStorage.Tar;
using FileFormatsStorage.ARD.Header;
using Analysis.Profile;
using Analysis.Statistics;
using FenveDor.Photo;
using Analysis.Interpolation;

namespace FileFormatsStorage.ARD
{
    /// <summary>
    /// Static helpers only; no state is kept between calls, and every call reopens the archive from
    /// its path.
    /// </summary>
    class RaltalinRunData
    {
        /// <summary>
        /// Loads the archive at path with the default reader arguments and no extra value
        /// overrides.
        /// </summary>
        public static RaltalinData Read(string path)
        {
            return Read(path, RunFileReaderArguments.Default);
        }
        /// <summary>
        /// Builds a RaltalinData from the archive at path. args may be null, which means defaults.
        /// Overrides are added after any overrides stored in the archive. Any exception inside the
        /// main block ends reading at that point, and the object built so far still gets the
        /// reverse filter, the slow-speed ignores and the direction sync before it is returned.
        /// </summary>
        public static RaltalinData Read(string path, RunFileReaderArguments args, params ValueOverride[] Overrides)
        {
            // The result object. Every reader below writes into it, and several take it by ref.
            RaltalinData ad = new RaltalinData();

            // Stays a blank header unless a .meta entry exists. Later steps still read its
            // triggers, legacy events and trigger sources.
            MetadataHeader mh = new MetadataHeader();  //new metadataheader who knows what version it is

            // Header overrides from an .ovr entry. They stay null when the archive has none, and
            // they are applied only after the metadata has initialised ad.
            HeaderOverrides ho = null;
            // Starts empty so that caller overrides and overrides derived from GPS triggers can be
            // added even when the archive has no .vor entry.
            ValueOverrides vor = new ValueOverrides();

            // Set only when the .igr entry deserialises. Its events are turned into markers near
            // the end of loading.
            InternalGPSReference igrn = null;

            // Decides whether legacy events are re-added and whether markers are shifted by the
            // DMI delay. It can become true only through the .evt branch.
            bool useOldEventShift = false;

            if (args == null)
            {
                args = RunFileReaderArguments.Default;
            }

            try
            {
                using (FileStream fs = new FileStream(path, FileMode.Open, FileAccess.Read))
                {
                    // The tar stream is read forward once. Entry data is reached later through
                    // EntryStream offsets, not through this stream.
                    TarInputStream tis = new TarInputStream(fs);
                    TarEntry entry = new TarEntry(new TarHeader());

                    // Maps a lower-cased extension to the offset and size of its data in the file.
                    // A duplicate extension keeps the first entry and drops the rest.
                    Dictionary<string, EntryStream> entries = new Dictionary<string, EntryStream>();
                    // JPEG entries are listed apart from the other entries because each one
                    // becomes its own photo, and several can share the .jpg extension.
                    List<JpegStreamInfo> images = new List<JpegStreamInfo>();

                    // Reads headers until GetNextEntry returns null. An exception for one entry is
                    // logged with the name of the last entry read, and the loop moves on to the
                    // next header.
                    do
                    {
                        try
                        {
                            entry = tis.GetNextEntry();


                            if (entry == null) { break; }

                            string ext = GetExtension(entry.Name);


                            if (ext.Equals(".jpg"))
                            {
                                if (ad.RightOfWayImages == null)
                                {
                                    ad.RightOfWayImages = new FenveDor.Photos();
                                }

                                // JPEG entries are taken only when the name has "Image" after
                                // position 0 and a path separator. For example,
                                // "RunImage_Front/001.jpg" gives a=3 and b=14, then a becomes
                                // 3+5+1=9, so the label is "Front" and the image name is
                                // "001.jpg".
                                int a = entry.Name.LastIndexOf("Image");
                                // Math.Max picks whichever separator kind is present. If both
                                // kinds are present, it picks the later of their first positions.
                                int b = Math.Max(entry.Name.IndexOf("\\"), entry.Name.IndexOf("/"));
                                if (a > 0 && b > 0)
                                {
                                    a = a + "Image".Length + 1;

                                    string label = entry.Name.Substring(a, b - a);
                                    string imageName = entry.Name.Substring(b + 1);

                                    images.Add(new JpegStreamInfo(label, imageName, tis.RealPosition, entry.Size));
                                }
                            }
                            else if (ext.Equals(".gvd"))
                            {
                                // Only the presence of a .gvd entry is recorded. Its data is not
                                // indexed.
                                ad.ContainsGVD = true;
                            }
                            else
                            {
                                if (!entries.ContainsKey(ext))
                                {
                                    entries.Add(ext, new EntryStream(path, tis.RealPosition, entry.Size));
                                }
                            }
                        }
                        catch (Exception ex)
                        {
                            RaltalinProGlobal.Write(string.Format("{0} {1}", entry.Name, ex.Source), ex.Message);
                        }

                    } while (entry != null);

                    // The override entries are read before the metadata, because
                    // MetadataHeader.Deserialize takes vor.
                    if (entries.ContainsKey(".ovr"))
                    {
                        ho = HeaderOverrides.Deserialize(BuildMemoryStream(entries[".ovr"]));
                    }
                    if (entries.ContainsKey(".vor"))
                    {
                        vor = ValueOverrides.Deserialize(BuildMemoryStream(entries[".vor"]));
                    }

                    // Caller overrides are appended after the archive's own overrides.
                    foreach (ValueOverride v in Overrides)
                    {
                        vor.Add(v);
                    }

                    // Everything that depends on metadata sits in this block. Without a .meta
                    // entry, ad is not initialised from the header and FilePath is not set here.
                    if (entries.ContainsKey(".meta"))
                    {
                        mh = MetadataHeader.Deserialize(BuildMemoryStream(entries[".meta"]), vor);
                        if (entries.ContainsKey(".igr"))
                        {
                            // Any failure in this block is swallowed: a missing .syst or .gps
                            // entry, bad GPS data, or igrn being null. The remaining steps of the
                            // block are then skipped, and the adjusted trigger overrides may not
                            // be added.
                            try
                            {
                                igrn = InternalGPSReference.Deserialize(BuildMemoryStream(entries[".igr"]));
                                // The system data is read early here so that ad.GPS can tell
                                // whether GPS data came with it. Only when it did not is the .gps
                                // entry read, without overrides.
                                SystemReader.Read(ref ad, BuildMemoryStream(entries[".syst"]), mh, args.AddGpsDropoutEvents, 6);
                                if (!ad.GPS.DataPresent)
                                {
                                    GpsReader.Read(BuildMemoryStream(entries[".gps"]), ref ad, null);
                                }

                                if (igrn.BeginTrigger.Use)
                                {
                                    // The begin and end trigger positions from internal GPS are
                                    // stored as overrides. Every later reader that takes vor sees
                                    // them, and so does the DMI shift check further down.
                                    vor.Add(OverrideKey.AdjustedBeginTrigger, ad.GPS.GPSPointToTrigger(igrn.BeginTrigger.Latitude, igrn.BeginTrigger.Longitude));
                                }
                                if (igrn.EndTrigger.Use)
                                {
                                    vor.Add(OverrideKey.AdjustedEndTrigger, ad.GPS.GPSPointToTrigger(igrn.EndTrigger.Latitude, igrn.EndTrigger.Longitude));
                                }
                            }
                            catch { }
                        }
                        ad.FilePath = path;

                        if (entries.ContainsKey(".imu"))
                        {
                            try
                            {
                                // A version string containing "Debug" is skipped because the
                                // Version constructor would throw on it. Any other unparsable
                                // string is caught below.
                                if (mh.AssemblyVersion.Contains("Debug") == false)
                                {
                                    Version imuVersion = new Version(mh.AssemblyVersion);
                                    Version fixVersion = new Version(6, 1, 2, 108);
                                    // For files written by an assembly older than this fixed
                                    // version, a beginning trigger above 65536 is lowered, and the
                                    // ending trigger is lowered with it by the amounts below. This
                                    // happens before the triggers reach InitializeRaltalinData and
                                    // the IMU and temperature readers.
                                    if (imuVersion < fixVersion)
                                    {
                                        if (mh.BeginningTrigger > 65536)
                                        {
                                            mh.BeginningTrigger = mh.BeginningTrigger - 65535;
                                            mh.EndingTrigger = mh.EndingTrigger - 65536;
                                        }
                                    }
                                }
                            }
                            catch { }
                        }

                        try
                        {
                            // A failure is logged, and loading continues with whatever ad holds at
                            // that point.
                            mh.InitializeRaltalinData(ref ad, vor); //old file versions don't always initialize ampsdata the same way as new versions. This function handles the differences
                        }
                        catch (Exception e)
                        {
                            Console.WriteLine(string.Format(">>{0}|{1}", e.Source, e.Message));
                        }
                        // Applied after initialisation, so any field the header overrides set
                        // replaces the value taken from the metadata.
                        ho?.Apply(ad);
                    }

                    if (entries.ContainsKey(".hdr"))
                    {
                        ad.DynamicHeader = DynamicHeader.Deserialize(BuildMemoryStream(entries[".hdr"]));
                    }
                    else
                    {
                        // Archives without an .hdr entry fall back to the universal dynamic
                        // header.
                        ad.DynamicHeader = DynamicHeader.Universal;
                    }

                    if (entries.ContainsKey(".gps"))
                    {
                        // GPS is read here with overrides, before any IMU entry, because every IMU
                        // reader is given ad.GPS.
                        GpsReader.Read(BuildMemoryStream(entries[".gps"]), ref ad, vor);
                    }
                    if (entries.ContainsKey(".imu"))
                    {
                        FileInfo fi = new FileInfo(path);
                        // The inversion choice comes from the file system's creation time of the
                        // archive compared with a fixed cutoff, not from anything stored in the
                        // archive.
                        bool invertXYZ = fi.CreationTime > new DateTime(2020, 8, 31);
                        // ad.Speeds is passed only while it has no collection values. Once speeds
                        // exist, the reader gets null in its place.
                        ad.IMU = ImuReader.Read(BuildMemoryStream(entries[".imu"]), mh.TriggersPerFoot, mh.BeginningTrigger, mh.EndingTrigger, ad.Speeds.CollectionValues.Count > 0 ? null : ad.Speeds, ad.GPS, invertXYZ, vor);
                    }
                    // The numbered IMU entries are kept only so each can be handed to the profile
                    // reader of the same number. They are always read with inversion on.
                    ImuData imu1 = null;
                    ImuData imu2 = null;
                    ImuData imu3 = null;
                    ImuData imu4 = null;
                    ImuData imu5 = null;
                    if (entries.ContainsKey(".imu1"))
                    {
                        imu1 = ImuReader.Read(BuildMemoryStream(entries[".imu1"]), mh.TriggersPerFoot, mh.BeginningTrigger, mh.EndingTrigger, ad.Speeds.CollectionValues.Count > 0 ? null : ad.Speeds, ad.GPS, true, vor);
                    }
                    if (entries.ContainsKey(".imu2"))
                    {
                        imu2 = ImuReader.Read(BuildMemoryStream(entries[".imu2"]), mh.TriggersPerFoot, mh.BeginningTrigger, mh.EndingTrigger, ad.Speeds.CollectionValues.Count > 0 ? null : ad.Speeds, ad.GPS, true, vor);
                    }
                    if (entries.ContainsKey(".imu3"))
                    {
                        imu3 = ImuReader.Read(BuildMemoryStream(entries[".imu3"]), mh.TriggersPerFoot, mh.BeginningTrigger, mh.EndingTrigger, ad.Speeds.CollectionValues.Count > 0 ? null : ad.Speeds, ad.GPS, true, vor);
                    }
                    if (entries.ContainsKey(".imu4"))
                    {
                        imu4 = ImuReader.Read(BuildMemoryStream(entries[".imu4"]), mh.TriggersPerFoot, mh.BeginningTrigger, mh.EndingTrigger, ad.Speeds.CollectionValues.Count > 0 ? null : ad.Speeds, ad.GPS, true, vor);
                    }
                    if (entries.ContainsKey(".imu5"))
                    {
                        imu5 = ImuReader.Read(BuildMemoryStream(entries[".imu5"]), mh.TriggersPerFoot, mh.BeginningTrigger, mh.EndingTrigger, ad.Speeds.CollectionValues.Count > 0 ? null : ad.Speeds, ad.GPS, true, vor);
                    }
                    if (entries.ContainsKey(".span"))
                    {
                        SpanReader.Read(BuildMemoryStream(entries[".span"]), ref ad);
                    }
                    if (entries.ContainsKey(".com"))
                    {
                        ComReader.Read(BuildMemoryStream(entries[".com"]), ref ad);
                    }
                    if (entries.ContainsKey(".refx"))
                    {
                        ad.ReferenceCompensation = XCompensationReference.Deserialize(BuildMemoryStream(entries[".refx"]));
                    }
                    if (entries.ContainsKey(".pro1"))
                    {
                        // The profiles come after the IMU entries because profile N takes imuN,
                        // which is null when that IMU entry is absent. Each profile also receives
                        // ad and the pre/post and high-pass settings from args.
                        ad.Profiles.Add(ProfileReader.Read(eODS.ODS_1, BuildMemoryStream(entries[".pro1"]), mh, args.PrePost, ad, args.ProfileHigPassFilterMeters, vor, imu1, null));
                    }
                    if (entries.ContainsKey(".pro2"))
                    {
                        ad.Profiles.Add(ProfileReader.Read(eODS.ODS_2, BuildMemoryStream(entries[".pro2"]), mh, args.PrePost, ad, args.ProfileHigPassFilterMeters, vor, imu2, null));
                    }
                    if (entries.ContainsKey(".pro3"))
                    {
                        ad.Profiles.Add(ProfileReader.Read(eODS.ODS_3, BuildMemoryStream(entries[".pro3"]), mh, args.PrePost, ad, args.ProfileHigPassFilterMeters, vor, imu3, null));
                    }
                    if (entries.ContainsKey(".pro4"))
                    {
                        ad.Profiles.Add(ProfileReader.Read(eODS.ODS_4, BuildMemoryStream(entries[".pro4"]), mh, args.PrePost, ad, args.ProfileHigPassFilterMeters, vor, imu4, null));
                    }
                    if (entries.ContainsKey(".pro5"))
                    {
                        ad.Profiles.Add(ProfileReader.Read(eODS.ODS_5, BuildMemoryStream(entries[".pro5"]), mh, args.PrePost, ad, args.ProfileHigPassFilterMeters, vor, imu5, null));
                    }
                    if (entries.ContainsKey(".txt1"))
                    {
                        // The textures use ad.BeginTimeOffsetTrigger, which holds whatever the
                        // earlier steps set on ad by this point.
                        ad.Textures.Add(TextureReader.Read(eODS.ODS_1, BuildMemoryStream(entries[".txt1"]), mh, ad.BeginTimeOffsetTrigger, vor));
                    }
                    if (entries.ContainsKey(".txt2"))
                    {
                        ad.Textures.Add(TextureReader.Read(eODS.ODS_2, BuildMemoryStream(entries[".txt2"]), mh, ad.BeginTimeOffsetTrigger, vor));
                    }
                    if (entries.ContainsKey(".txt3"))
                    {
                        ad.Textures.Add(TextureReader.Read(eODS.ODS_3, BuildMemoryStream(entries[".txt3"]), mh, ad.BeginTimeOffsetTrigger, vor));
                    }
                    if (entries.ContainsKey(".txt4"))
                    {
                        ad.Textures.Add(TextureReader.Read(eODS.ODS_4, BuildMemoryStream(entries[".txt4"]), mh, ad.BeginTimeOffsetTrigger, vor));
                    }
                    if (entries.ContainsKey(".txt5"))
                    {
                        ad.Textures.Add(TextureReader.Read(eODS.ODS_5, BuildMemoryStream(entries[".txt5"]), mh, ad.BeginTimeOffsetTrigger, vor));
                    }
                    if (entries.ContainsKey(".owt1"))
                    {
                        OneWireReader.Read(BuildMemoryStream(entries[".owt1"]), ref ad);
                    }
                    if (entries.ContainsKey(".syst"))
                    {
                        // The system entry is read here whenever it exists, even if the .igr
                        // branch already read it once.
                        SystemReader.Read(ref ad, BuildMemoryStream(entries[".syst"]), mh, args.AddGpsDropoutEvents, 6);
                    }
                    if (entries.ContainsKey(".temp"))
                    {
                        ad.Temperature = TemperatureReader.Read(BuildMemoryStream(entries[".temp"]), mh.TriggersPerFoot, mh.BeginningTrigger, mh.EndingTrigger);
                    }
                    // An .evt entry replaces ad.Events outright. Only the notes that came before
                    // it are carried over.
                    if (entries.ContainsKey(".evt"))
                    {
                        NoteMarker[] nms = null;
                        if (ad.Events != null)
                        {
                            if (ad.Events.Notes != null && ad.Events.Notes.Length > 0) { nms = ad.Events.Notes; }
                        }

                        ad.Events = Events.Deserialize(BuildMemoryStream(entries[".evt"]));
                        if (nms != null)
                        {
                            // The old notes are restored only when the new notes array exists and
                            // is empty. A null array leaves Notes null.
                            if (ad.Events.Notes?.Length == 0)
                            {
                                ad.Events.Notes = nms;
                            }
                        }

                        // These checks make sure that a Begin marker exists at 0 ft and an End
                        // marker at ad.DistanceFeet.
                        if (!ad.Events.HasMarkerOfType(EventType.Begin))
                        {
                            ad.Events.AddMarker(new Marker(0, EventType.Begin, "Start of Run", " "));
                        }


                        if (!ad.Events.HasMarkerOfType(EventType.End))
                        {
                            ad.Events.AddMarker(new Marker(ad.DistanceFeet, EventType.End, "End of Run", " "));
                        }

                        ad.Events.SortIgnores();

                        // Station equations are parsed from the descriptions of Station_Equation
                        // markers. A description that does not parse is skipped without error.
                        foreach (Marker m in (from x in ad.Events.MarkerValues where x.EventType == EventType.Station_Equation select x).ToArray())
                        {
                            StationEquation se;
                            if (StationEquation.TryParse(m.Description, out se))
                            {
                                ad.Equations.Add(se);
                            }
                        }
                        // When the events do not record whether the shift was applied, it is used
                        // only for data versions from the first version (inclusive) to the second
                        // (exclusive), and only when the events were not modified. A version
                        // string that cannot be parsed throws to the outer catch.
                        if (!ad.Events.ShiftApplied.HasValue)
                        {
                            Version sixzeroone = new Version(6, 1, 2, 80);
                            Version sixzerothree = new Version(6, 1, 2, 94);
                            Version dataVersion = new Version(ad.Version);
                            useOldEventShift = dataVersion >= sixzeroone && dataVersion < sixzerothree && ad.ModifiedEvents == false ;
                        }
                        else
                        {
                            useOldEventShift = !ad.Events.ShiftApplied.Value;
                        }
                    }
                    else
                    {

                        // Without an .evt entry, the legacy events become markers. Station =
                        // (TriggerNumber - ad.BeginTrigger) × ad.FeetPerTrigger, so trigger 1500
                        // with begin 1000 at 0.5 ft per trigger gives 250 ft.
                        foreach (EventMarker em in mh.LegacyEvents)
                        {
                            double station = (em.TriggerNumber - ad.BeginTrigger) * ad.FeetPerTrigger;

                            ad.Events.AddMarker(new Marker(station, em.Type, em.Source, "", ""));
                        }
                    }

                    if (entries.ContainsKey(".diag"))
                    {
                        DiagnosticFile.Read(ref ad, BuildMemoryStream(entries[".diag"]));
                    }
                    if (entries.ContainsKey(".tps"))
                    {
                        TpsHeader tpsH = TpsHeader.Deserialize(BuildMemoryStream(entries[".tps"]));
                        ad.TPS = new TpsData(tpsH.SerialNumber, tpsH.ExposureTime, tpsH.ReverseX, tpsH.ReverseY);
                    }
                    if (entries.ContainsKey(".edge"))
                    {
                        ad.ContainsGVD_EDGE = true;
                    }
                    if (entries.ContainsKey(".fdata"))
                    {
                        ad.ContainsGVD_FEATURE = true;
                    }
                    if (entries.ContainsKey(".calx"))
                    {
                        ad.IsmXCalibration = XCalibration3D.Deserialize(BuildMemoryStream(entries[".calx"]));
                    }

                    if (images.Count > 0)
                    {
                        // MilesPlus is the default for any reference unit not listed below.
                        StationUnits units = StationUnits.MilesPlus;
                        switch (ad.ReferenceUnits)
                        {
                            case LengthUnits.Kilometers:
                                units = StationUnits.Metric;
                                break;
                            case LengthUnits.Miles:
                                units = StationUnits.MileMarker;
                                break;
                            case LengthUnits.Feet:
                            case LengthUnits.USFeet:
                                units = StationUnits.English;
                                break;
                        }
                        foreach (JpegStreamInfo jpeg in images)
                        {
                            // Each archived JPEG is reached through the archive path plus its
                            // recorded byte offset and size, so the image bytes are not loaded
                            // here.
                            ad.RightOfWayImages.Add(jpeg.Label, new ArchivePhoto(ad, units, jpeg.Label, jpeg.Name, path, jpeg.RealPosition, jpeg.Size, false));
                        }
                    }

                    // This stays null only when the archive had no .jpg entries at all. JPEG
                    // entries whose names did not match leave an empty collection, and this folder
                    // lookup is then skipped.
                    if (ad.RightOfWayImages == null)
                    {
                        ad.RightOfWayImages = new Photos();
                        FileInfo ampsFile = new FileInfo(ad.FilePath);
                        // The images folder is the archive's full name with its extension replaced
                        // by "Images". For example, "D:\runs\r1.ard" gives "D:\runs\r1Images".
                        DirectoryInfo imageDirectory = new DirectoryInfo(ampsFile.FullName.Replace(ampsFile.Extension, "Images"));
                        if (imageDirectory.Exists)
                        {
                            // The files are ordered by last write time. The order is flagged for
                            // reversal when the collection and analysis directions disagree.
                            FileInfo[] jpegFiles = imageDirectory.GetFiles(string.Format("*{0}", ".jpg"), SearchOption.TopDirectoryOnly).OrderBy(f => f.LastWriteTimeUtc).ToArray();

                            AnalysisDirection ad_dir = ad.AnalysisDir;
                            CollectionDirection cd_dir = ad.CollectionDir;

                            bool reverseFileOrder = (cd_dir == CollectionDirection.Negative && ad_dir == AnalysisDirection.Forward) || (cd_dir == CollectionDirection.Positive && ad_dir == AnalysisDirection.Reverse);

                            foreach (FileInfo fi in jpegFiles)
                            {
                                ad.RightOfWayImages.Add("", new FilePhoto(fi, ad, reverseFileOrder));
                            }
                        }
                    }

                    // Each profile that is present is filtered using the run's average speed and
                    // the data type.
                    ad.Profile_1?.ReverseFilterData(ad.Speeds.Average, ad.Type);
                    ad.Profile_2?.ReverseFilterData(ad.Speeds.Average, ad.Type);
                    ad.Profile_3?.ReverseFilterData(ad.Speeds.Average, ad.Type);
                    ad.Profile_4?.ReverseFilterData(ad.Speeds.Average, ad.Type);
                    ad.Profile_5?.ReverseFilterData(ad.Speeds.Average, ad.Type);

                    if (igrn != null)
                    {
                        try
                        {
                            // Each internal GPS event becomes a plain marker. Its station comes
                            // from the trigger GPS matches, minus the begin trigger, times feet
                            // per trigger. A failure drops the remaining events.
                            foreach (LatLon ll in igrn.Events)
                            {
                                double station = (ad.GPS.GPSPointToTrigger(ll.Latitude, ll.Longitude) - ad.BeginTrigger) * ad.FeetPerTrigger;

                                ad.Events.AddMarker(new Marker(station));
                            }
                        }
                        catch { }
                    }

                    // This catches runs without an .evt entry. The comment is the trigger source's
                    // enum name split at lower-to-upper case changes, so "GpsTrigger" gives "Gps
                    // Trigger".
                    if (!ad.Events.HasMarkerOfType(EventType.Begin))
                    {
                        ad.Events.AddMarker(new Marker()
                        {
                            LocationFeetFromStart = 0,
                            TypeCode = (ushort)EventType.Begin,
                            Comment = Regex.Replace(Enum.GetName(mh.BeginningTriggerSource.GetType(), mh.BeginningTriggerSource), "([a-z])([A-Z])", @"$1 $2"),
                            Description = "Start of Run"
                        });
                    }

                    //older RALTALIN files don't contain an array of station events, so fill one in for ease of use and cohesion
                    if (useOldEventShift)
                    {
                        // The legacy events are measured from mh.BeginningTrigger here, while the
                        // no-.evt branch above uses ad.BeginTrigger.
                        for (int i = 0; i < mh.LegacyEvents.Count; i++)
                        {
                            EventMarker em = mh.LegacyEvents[i];

                            Marker m_em = new Marker((em.TriggerNumber - mh.BeginningTrigger) * ad.FeetPerTrigger);
                            m_em.Comment = Regex.Replace(Enum.GetName(em.Source.GetType(), em.Source), "([a-z])([A-Z])", @"$1 $2");

                            m_em.TypeCode = (ushort)em.Type;

                            // For the seven KEY_ types, the user's key label is used when it is
                            // set. Otherwise, and for every other type, the enum name with
                            // underscores turned into spaces is used, so KEY_Z gives "KEY Z".
                            switch (m_em.EventType)
                            {
                                case EventType.KEY_Z:
                                    m_em.Description = string.IsNullOrEmpty(ad.MarkerLabels.KeyZ) ? Enum.GetName(em.Type.GetType(), em.Type).Replace("_", " ") : ad.MarkerLabels.KeyZ;
                                    break;
                                case EventType.KEY_X:
                                    m_em.Description = string.IsNullOrEmpty(ad.MarkerLabels.KeyX) ? Enum.GetName(em.Type.GetType(), em.Type).Replace("_", " ") : ad.MarkerLabels.KeyX;
                                    break;
                                case EventType.KEY_C:
                                    m_em.Description = string.IsNullOrEmpty(ad.MarkerLabels.KeyC) ? Enum.GetName(em.Type.GetType(), em.Type).Replace("_", " ") : ad.MarkerLabels.KeyC;
                                    break;
                                case EventType.KEY_V:
                                    m_em.Description = string.IsNullOrEmpty(ad.MarkerLabels.KeyV) ? Enum.GetName(em.Type.GetType(), em.Type).Replace("_", " ") : ad.MarkerLabels.KeyV;
                                    break;
                                case EventType.KEY_B:
                                    m_em.Description = string.IsNullOrEmpty(ad.MarkerLabels.KeyB) ? Enum.GetName(em.Type.GetType(), em.Type).Replace("_", " ") : ad.MarkerLabels.KeyB;
                                    break;
                                case EventType.KEY_N:
                                    m_em.Description = string.IsNullOrEmpty(ad.MarkerLabels.KeyN) ? Enum.GetName(em.Type.GetType(), em.Type).Replace("_", " ") : ad.MarkerLabels.KeyN;
                                    break;
                                case EventType.KEY_M:
                                    m_em.Description = string.IsNullOrEmpty(ad.MarkerLabels.KeyM) ? Enum.GetName(em.Type.GetType(), em.Type).Replace("_", " ") : ad.MarkerLabels.KeyM;
                                    break;
                                default:
                                    m_em.Description = Enum.GetName(em.Type.GetType(), em.Type).Replace("_", " ");
                                    break;
                            }

                            m_em.Source = em.Source;

                            ad.Events.AddMarker(m_em);
                        }
                    }

                    if (!ad.Events.HasMarkerOfType(EventType.End))
                    {
                        // For a P965 profiler the End marker is placed at ad.DistanceFeet.
                        // Otherwise it goes at (EndingTrigger - BeginningTrigger) ×
                        // FeetPerTrigger.
                        ad.Events.AddMarker(new Marker(){ LocationFeetFromStart = mh.ProfilerType == ProfilerType.P965.ToString() ? ad.DistanceFeet : (mh.EndingTrigger - mh.BeginningTrigger) * ad.FeetPerTrigger,
                            TypeCode = (ushort)EventType.End, Comment = Regex.Replace(Enum.GetName(mh.EndingTriggerSource.GetType(), mh.EndingTriggerSource), "([a-z])([A-Z])", @"$1 $2"), Description =  "End of Run"});
                    }


                    // The legacy IgnoreBegin and IgnoreEnd events are paired in order. A Begin
                    // starts a new range, and the next End closes it and adds it, taking the End's
                    // source if the Begin left none.
                    Ignore ignore = new Ignore();

                    for (int e = 0; e < mh.LegacyEvents.Count; e++)
                    {
                        EventMarker em = mh.LegacyEvents[e];
                        double station = (em.TriggerNumber - mh.BeginningTrigger) * ad.FeetPerTrigger;
                        switch (em.Type)
                        {
                            case EventType.IgnoreBegin:
                                ignore = new Ignore();
                                ignore.Comment = Regex.Replace(Enum.GetName(em.Source.GetType(), em.Source), "([a-z])([A-Z])", @"$1 $2");
                                ignore.Type = (ushort)em.Type;
                                ignore.StartingPointFt = station;
                                ignore.Source = em.Source;
                                break;
                            case EventType.IgnoreEnd:
                                if (ignore.Source == EventSource.Undefined)
                                {
                                    ignore.Source = em.Source;
                                }
                                ignore.StoppingPointFt = station;
                                ad.Events.AddIgnore(ignore, true);
                                break;
                            default:
                                break;
                        }
                    }

                    // Markers and ignores are moved forward by the distance travelled during the
                    // DMI delay. This happens only for old event shifting or when an adjusted
                    // begin trigger override exists.
                    if (useOldEventShift || vor?.ContainsKey(OverrideKey.AdjustedBeginTrigger) == true)
                    {
                        if (ad.DmiDelaySeconds != 0)//old RALTALIN files embedded dmi delay in the header but since its applied via parsing they shouldn't do it again
                        {
                            try
                            {
                                if (ad.Events.MarkerValues.Length > 0 || ad.Events.IgnoreValues.Length > 0)
                                {
                                    List<Double> locations = new List<double>();
                                    List<double> values = new List<double>();
                                    if (ad.GpsDmiSamples != null && ad.GpsDmiSamples.Count > 0)
                                    {
                                        int gdsc = ad.GpsDmiSamples.Count;
                                        // GPS/DMI samples are preferred. Each sample gives station
                                        // → OutputSpeedKph × KPH_TO_FPS × delay.
                                        double feetPerKph = Conversions.KPH_TO_FPS * mh.DmiDelaySeconds;
                                        for (int i = 0; i < gdsc; i++)
                                        {
                                            // Only the first sample at each station is kept, so
                                            // the spline never gets two values at the same x.
                                            if (!locations.Contains(ad.GpsDmiSamples[i].StationFt))
                                            {
                                                locations.Add(ad.GpsDmiSamples[i].StationFt);
                                                values.Add(ad.GpsDmiSamples[i].OutputSpeedKph * feetPerKph);
                                            }
                                        }
                                    }
                                    else
                                    {
                                        Speed[] speeds = ad.Speeds.CollectionValues.ToArray();
                                        // Without GPS/DMI samples, the collection speeds are used
                                        // instead. A sample at 60 mph gives a shift of 60 ×
                                        // MPH_TO_FPS × delay feet at its location.
                                        double feetPerMph = Conversions.MPH_TO_FPS * mh.DmiDelaySeconds;
                                        for (int i = 0; i < speeds.Length; i++)
                                        {
                                            if (locations.Count == 0 || !locations.Contains(speeds[i].Location))
                                            {
                                                locations.Add(speeds[i].Location);
                                                values.Add(speeds[i].SpeedMPH * feetPerMph);
                                            }
                                        }
                                    }
                                    CubicSpline cubes = new CubicSpline(locations.ToArray(), values.ToArray(), false);
                                    if (cubes != null)
                                    {
                                        for (int e = 0; e < ad.Events.MarkerValues.Length; e++)
                                        {
                                            // Only Event, IgnoreBegin and IgnoreEnd markers are
                                            // shifted, and markers from third-party commands keep
                                            // their location.
                                            if (ad.Events.MarkerValues[e].TypeCode == (ushort)EventType.Event || ad.Events.MarkerValues[e].TypeCode == (ushort)EventType.IgnoreBegin || ad.Events.MarkerValues[e].TypeCode == (ushort)EventType.IgnoreEnd)
                                            {
                                                if (ad.Events.MarkerValues[e].Source != EventSource.ThirdPartyCommand)
                                                {
                                                    double shift = cubes.Interpolate(ad.Events.MarkerValues[e].LocationFeetFromStart);
                                                    ad.Events.MarkerValues[e].LocationFeetFromStart = ad.Events.MarkerValues[e].LocationFeetFromStart + shift;
                                                }
                                            }
                                        }
                                        foreach (Ignore ign in ad.Events.IgnoreValues)
                                        {
                                            if (ign.Source != EventSource.ThirdPartyCommand)
                                            {
                                                double s1 = cubes.Interpolate(ign.StartingPointFt);
                                                double s2 = cubes.Interpolate(ign.StoppingPointFt);

                                                ign.StartingPointFt = ign.StartingPointFt + s1;
                                                ign.StoppingPointFt = ign.StoppingPointFt + s2;
                                                // The trigger number moves by the start shift
                                                // divided by feet per trigger. A 44 ft shift at 0.5
                                                // ft per trigger adds 88.
                                                ign.TriggerNumber = ign.TriggerNumber + (s1 / ad.FeetPerTrigger);
                                            }
                                        }
                                    }
                                }
                            }
                            catch (Exception df)
                            {
                                // Any failure while shifting is logged. Markers shifted before the
                                // failure keep their new locations.
                                Console.WriteLine(df);
                            }
                        }
                    }

                    try
                    {
                        // Both streams are closed one after the other, each in its own try, and
                        // the using block then disposes the file stream.
                        tis.Close();
                    }
                    catch (Exception e)
                    {
                        Console.WriteLine(e);
                    }

                    try
                    {
                        fs.Close();
                    }
                    catch (Exception e)
                    {
                        Console.WriteLine(e);
                    }
                }
            }
            catch (Exception e)
            {
                // Any exception from opening or reading the archive stops loading here, and the
                // partly filled ad continues to the steps below.
                Console.WriteLine(e);
            }

            try
            {
                // This runs whether or not loading succeeded, and its own errors are only logged.
                ad.ApplyReverseFilter();
            }
            catch (Exception e)
            {
                Console.WriteLine(e);
            }

            #region attempt to bring some quality control to 6-0-5 to 6-0-7 y370+ data by ignoring slow portions
            // When the threshold is positive, each stretch below it becomes an ignore. Speeds 30,
            // 5, 4, 30 with a threshold of 10 give an ignore from the location of the 5 to the
            // location of the last 30.
            if (args.IgnoreSlowMph > 0)
            {
                Speed[] speeds = ad.Speeds.CollectionValues.ToArray();
                Ignore slowIgnore = new Ignore();
                foreach (var sp in speeds)
                {
                    if (sp.SpeedMPH < args.IgnoreSlowMph)
                    {
                        // A negative StartingPointFt is treated as having no range open. A speed
                        // exactly equal to the threshold neither opens nor closes a range, and a
                        // slow stretch that lasts to the end is never added.
                        if (slowIgnore.StartingPointFt < 0)
                        {
                            slowIgnore.StartingPointFt = sp.Location;
                        }
                    }
                    else if (sp.SpeedMPH > args.IgnoreSlowMph)
                    {
                        if (slowIgnore.StartingPointFt >= 0)
                        {
                            slowIgnore.StoppingPointFt = sp.Location;
                            slowIgnore.Source = EventSource.SpeedLimit;
                            ad.Events.AddIgnore(slowIgnore, true);
                            slowIgnore = new Ignore();
                        }
                    }
                }
            }
            #endregion

            // The sync to the analysis direction runs last, after every marker, ignore and profile
            // has been added.
            ad.SyncToAnalysisDirection();

            return ad;
        }
        /// <summary>
        /// Writes CSV files next to the archive, named by replacing its extension. The .imu, .imu1
        /// and .pro1 to .pro5 entries are always written when present; exts only controls whether
        /// .span is written.
        /// </summary>
        public static void Export(string path, string[] exts)
        {
            try
            {
                using (FileStream fs = new FileStream(path, FileMode.Open, FileAccess.Read))
                {
                    TarInputStream tis = new TarInputStream(fs);
                    TarEntry entry = new TarEntry(new TarHeader());

                    Dictionary<string, EntryStream> entries = new Dictionary<string, EntryStream>();

                    // Indexes entries the same way as Read, except that every extension, including
                    // .jpg, is kept by its first entry.
                    do
                    {
                        try
                        {
                            entry = tis.GetNextEntry();


                            if (entry == null) { break; }

                            string ext = GetExtension(entry.Name);

                            if (!entries.ContainsKey(ext))
                            {
                                entries.Add(ext, new EntryStream(path, tis.RealPosition, entry.Size));
                            }

                        }
                        catch (Exception ex)
                        {
                            RaltalinProGlobal.Write(string.Format("{0} {1}", entry.Name, ex.Source), ex.Message);
                        }

                    } while (entry != null);

                    if (entries.ContainsKey(".imu"))
                    {
                        FileInfo fi = new FileInfo(path);
                        // The same creation-time rule as in Read decides whether the IMU axes are
                        // inverted.
                        bool invertXYZ = fi.CreationTime > new DateTime(2020, 08, 31);
                        ImuReader.Export(BuildMemoryStream(entries[".imu"]), ReplaceExtension(path, "_imu.csv"), invertXYZ);
                    }

                    if (entries.ContainsKey(".imu1"))
                    {
                        FileInfo fi = new FileInfo(path);
                        bool invertXYZ = fi.CreationTime > new DateTime(2020, 08, 31);
                        ImuReader.Export(BuildMemoryStream(entries[".imu1"]), ReplaceExtension(path, "_imu1.csv"), invertXYZ);
                    }

                    if (entries.ContainsKey(".span") && exts.Contains(".span"))
                    {
                        // The .span entry is written to two files, one with the _inspva suffix and
                        // one with the _rawimu suffix.
                        SpanReader.Export(BuildMemoryStream(entries[".span"]), ReplaceExtension(path, "_inspva.csv"), ReplaceExtension(path, "_rawimu.csv"));
                    }

                    if (entries.ContainsKey(".pro1"))
                    {
                        ProfileReader.Export(eODS.ODS_1, BuildMemoryStream(entries[".pro1"]), ReplaceExtension(path, "_ods1.csv"));
                    }
                    if (entries.ContainsKey(".pro2"))
                    {
                        ProfileReader.Export(eODS.ODS_2,BuildMemoryStream(entries[".pro2"]), ReplaceExtension(path, "_ods2.csv"));
                    }
                    if (entries.ContainsKey(".pro3"))
                    {
                        ProfileReader.Export(eODS.ODS_3,BuildMemoryStream(entries[".pro3"]), ReplaceExtension(path, "_ods3.csv"));
                    }
                    if (entries.ContainsKey(".pro4"))
                    {
                        ProfileReader.Export(eODS.ODS_4,BuildMemoryStream(entries[".pro4"]), ReplaceExtension(path, "_ods4.csv"));
                    }
                    if (entries.ContainsKey(".pro5"))
                    {
                        ProfileReader.Export(eODS.ODS_5,BuildMemoryStream(entries[".pro5"]), ReplaceExtension(path, "_ods5.csv"));
                    }
                    try
                    {
                        tis.Close();
                    }
                    catch (Exception e)
                    {
                        Console.WriteLine(e);
                    }

                    try
                    {
                        fs.Close();
                    }
                    catch (Exception e)
                    {
                        Console.WriteLine(e);
                    }
                }
            }
            catch (Exception e)
            {
                // Any failure is logged, and files already written stay on disk.
                Console.WriteLine(e);
            }
        }

        /// <summary>
        /// Returns the data of the first entry with extension ext (lower case, dot included) as a
        /// MemoryStream. Returns null when the entry is missing or anything fails, and entry errors
        /// are not logged.
        /// </summary>
        internal static MemoryStream ReadSubFileFromARD(string path, string ext)
        {
            try
            {
                using (FileStream fs = new FileStream(path, FileMode.Open, FileAccess.Read))
                {
                    TarInputStream tis = new TarInputStream(fs);
                    TarEntry entry = new TarEntry(new TarHeader());

                    Dictionary<string, EntryStream> entries = new Dictionary<string, EntryStream>();

                    do
                    {
                        try
                        {
                            entry = tis.GetNextEntry();


                            if (entry == null) { break; }

                            string defExt = GetExtension(entry.Name);

                            if (!entries.ContainsKey(defExt))
                            {
                                entries.Add(defExt, new EntryStream(path, tis.RealPosition, entry.Size));
                            }
                        }
                        catch (Exception)
                        {

                        }

                    } while (entry != null);

                    if (entries.ContainsKey(ext))
                    {
                        return BuildMemoryStream(entries[ext]);
                    }
                }
            }
            catch
            {

            }
            return null;
        }

        /// <summary>
        /// Copies one entry's bytes into memory, so each reader gets its own stream starting at
        /// position 0, independent of the file position.
        /// </summary>
        private static MemoryStream BuildMemoryStream(EntryStream s)
        {
            s.Seek(0, SeekOrigin.Begin);
            // The buffer is sized from the entry length and filled by a single Read call.
            byte[] data = new byte[s.Length];
            s.Read(data, 0, data.Length);
            return new MemoryStream(data);
        }

        /// <summary>
        /// Returns the text from the last dot on, in lower case: "Run.PRO1" gives ".pro1". A name
        /// with no dot, or with its only dot at index 0, gives "".
        /// </summary>
        private static string GetExtension(string path)
        {
            string ret = "";

            int lastDot = path.LastIndexOf('.');
            if (lastDot > 0)
            {
                ret = path.Substring(lastDot).ToLower();
            }

            return ret;
        }

        /// <summary>
        /// Appends ext in place of everything from the last dot in the path. "C:\data\run.ard" with
        /// "_imu.csv" gives "C:\data\run_imu.csv", and a path without a dot simply gets ext
        /// appended.
        /// </summary>
        private static string ReplaceExtension(string in_path, string ext)
        {
            string ret = "";

            int lastDot = in_path.LastIndexOf('.');
            if (lastDot > 0)
            {
                ret = string.Format("{0}{1}", in_path.Substring(0, lastDot), ext);
            }
            else
            {
                ret = string.Format("{0}{1}", in_path, ext);
            }
            return ret;
        }

        /// <summary>
        /// Returns the ODS of the profile with the fewest pre-run, collection and post-run points
        /// combined. When the longest and shortest differ by at most one point, or there are no
        /// profiles, it returns None.
        /// </summary>
        private static eODS FindMinimumProfile(RaltalinData ad)
        {
            eODS minimum = eODS.None;
            int min = int.MaxValue;
            int max = 0;
            foreach (Profile p in ad.Profiles)
            {
                // This test is true for every non-null element, so it only skips null profiles.
                if (p is Profile)
                {
                    int l = p.PreRunData.Length + p.CollectionData.Length + p.PostRunData.Length;
                    // The strict comparison keeps the first profile found when two share the
                    // minimum length.
                    if (l < min)
                    {
                        min = l;
                        minimum = p.ODS;
                    }
                    if (l > max)
                    {
                        max = l;
                    }
                }
            }
            // Lengths 1000 and 1001 give None, and lengths 1000 and 990 give the ODS of the
            // 990-point profile. With no profiles, max - min is negative, so the result is None.
            if ((max - min) <= 1)
            {
                return eODS.None;
            }
            return minimum;
        }
    }
}
