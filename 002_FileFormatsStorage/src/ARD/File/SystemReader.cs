/*
 * Parses a stream of 5-byte samples into the RaltalinData passed by ref, choosing what to do from
 * each sample's identifier byte. Elevation samples go into the pre-run, run and post-run lists of
 * up to five profiles. Other samples carry speeds, two GPS record formats, GPS-DMI readings,
 * alarms and errors. Locals shared across iterations carry state between samples: the target
 * resolution, the 16-bit trigger rollover counters, the partly built GPS records, and a pending
 * GPS-DMI sample that earlier identifiers fill and identifier 207 closes. After the stream ends, a
 * speed list built from the GPS-DMI samples is passed to each profile's DigitalShiftData, and
 * dropout and recovery markers can be added. An exception while handling one sample is written to
 * the console and the loop goes on; any later exception ends the method the same way.
 */
using FileFormatsStorage.ADF;
using FileFormatsStorage.Packets.SixteenByte;
using Packets.SevenByte;
using FileFormatsStorage.ARD.Header;
using FileFormatsStorage.Packets;
using System;
using System.Linq;
using FenveDor;
using Packets;
using UnitsLib;

namespace FileFormatsStorage.ARD.File
{
    internal class SystemReader
    {
        /// <summary>
        /// Reads from the stream's current position to its end, so the caller must position ms at
        /// the first sample. meta supplies the trigger window, the delays and the GPS offset. ad is
        /// updated in place; its profiles and speed lists must already exist for the cases that use
        /// them.
        /// </summary>
        internal static void Read(ref RaltalinData ad, System.IO.MemoryStream ms, MetadataHeader meta, bool AddGpsDropoutEvents = false, double MaxAcceptableHDOP = 6.0)
        {
            // Trigger values are doubles, so every comparison and subtraction below against a uint
            // count is done in floating point, and a count before the start gives a negative
            // distance.
            double BeginTrigger = meta.BeginningTrigger;
            double EndTrigger = meta.EndingTrigger;
            double DmiDelaySeconds = meta.DmiDelaySeconds;
            // Converts triggers to feet: SamplesPerFoot 4 gives 0.25 ft per trigger. The division
            // is in double, so a SamplesPerFoot of zero yields infinity rather than throwing.
            double FeetPerTrigger = 1.0 / meta.SamplesPerFoot;
            // One 5-byte buffer is reused for every read, and a new Sample is built from it each
            // time.
            byte[] sampleBuffer = new byte[5];
            // Collects ten 4-byte slices (identifiers 213 to 222) into one 40-byte record for the
            // network GPS format.
            byte[] gpsBuffer = new byte[40];
            // Holds the four parts of the older GPS format; the parts persist across samples until
            // overwritten.
            GPS gps = new GPS();
            // Only the 227 case reads this state; the elevation cases overwrite it as they sort
            // values.
            State state = State.PRE_RUN;
            // Identifiers 193 to 196 fill this object's fields, and 207 stores it and starts a new
            // one, so those fields must arrive before their 207.
            GpsDmiSample gpsDmiSample = new GpsDmiSample();
            // Stays null until the first network GPS record, which fixes it once for the rest of
            // the stream.
            bool? useGpsTriggers = null;
            // Speed and profile samples are rescaled to the resolution of the first profile
            // present (left, then right, then center). Without a profile, or with a stored
            // resolution of zero, the standard profile resolution is used.
            uint resolution = DefaultSamples.Standard_Profile_Resolution;
            // Left has priority over right and right over center when more than one profile is
            // present.
            if (ad.ProfileLeft != null)
            {
                resolution = ad.ProfileLeft.Identifier.Resolution;
            }
            else if (ad.ProfileRight != null)
            {
                resolution = ad.ProfileRight.Identifier.Resolution;
            }
            else if (ad.ProfileCenter != null)
            {
                resolution = ad.ProfileCenter.Identifier.Resolution;
            }
            if (resolution == 0)
            {
                resolution = DefaultSamples.Standard_Profile_Resolution;
            }
            // Trigger counters in the stream are 16-bit and wrap around. Each rollover count adds
            // 65536 to rebuild a running trigger, so a raw 100 after one wrap gives 65636.
            int gpsRollovers = 0;
            ushort lastGpsTrigger = 0;
            int dmiRollovers = 0;
            ushort lastDmiTrigger = 0;
            // Holds the latest identifier-23 value, kept even when Profile_1 is absent.
            double elevation = 0.0;
            // When GPS already has data, new points are appended to it; otherwise a fresh
            // container spanning the header's begin and end triggers is used.
            if (!ad.GPS.DataPresent)
            {
                ad.GPS = new GPSPoints(meta.BeginningTrigger, meta.EndingTrigger);
            }
            try
            {
                // The stream is consumed as fixed 5-byte records, so every identifier, even an
                // unknown one, advances by exactly 5 bytes.
                while (ms.Position < ms.Length)
                {
                    try
                    {
                        ms.Read(sampleBuffer, 0, 5);
                        Sample sample = new Sample(sampleBuffer);
                        byte identifier = sample.Identifier;
                        switch (identifier)
                        {
                            // Identifier 227 steps the state PRE_RUN to COLLECTION, then
                            // COLLECTION to POST_RUN; in POST_RUN it leaves the state unchanged.
                            case 227:
                                if (state == State.PRE_RUN)
                                {
                                    state = State.COLLECTION;
                                }
                                else if (state == State.COLLECTION)
                                {
                                    state = State.POST_RUN;
                                }
                                break;
                            case 10:
                                state = State.COLLECTION;
                                break;
                            case 15:
                                state = State.POST_RUN;
                                break;
                            // This value is stored as read, without the resolution rescale the
                            // other elevation cases apply.
                            case 23:
                                {
                                    elevation = sample.Value;
                                    if (ad.Profile_1 == null)
                                    {
                                        break;
                                    }
                                    // Values are split by how many are already stored: with
                                    // BeginTrigger 100 and EndTrigger 1100 the first 100 values go
                                    // to Pre, the next 1000 to Run and the rest to Post.
                                    // Identifiers 23 and 17 fill the same Profile_1 lists, so they
                                    // share these counts.
                                    if (ad.Profile_1.ElevationInch.Pre.Count < BeginTrigger)
                                    {
                                        state = State.PRE_RUN;
                                        ad.Profile_1.ElevationInch.Pre.Add(elevation);
                                    }
                                    else if (ad.Profile_1.ElevationInch.Run.Count < EndTrigger - BeginTrigger)
                                    {
                                        state = State.COLLECTION;
                                        ad.Profile_1.ElevationInch.Run.Add(elevation);
                                    }
                                    else
                                    {
                                        state = State.POST_RUN;
                                        ad.Profile_1.ElevationInch.Post.Add(elevation);
                                    }
                                    break;
                                }
                            // Same sorting as identifier 23 for Profile_1, but each sample is
                            // first rescaled to the chosen resolution.
                            case 17:
                                {
                                    if (ad.Profile_1 == null)
                                    {
                                        break;
                                    }
                                    // Rebuilds the sample with the same identifier and data bytes
                                    // but the file's resolution, so Value is computed at that
                                    // resolution.
                                    if (resolution != sample.Resolution)
                                    {
                                        sample = new Sample(new SampleDescript(sample.Identifier, resolution), sample.Data);
                                    }
                                    if (ad.Profile_1.ElevationInch.Pre.Count < BeginTrigger)
                                    {
                                        state = State.PRE_RUN;
                                        ad.Profile_1.ElevationInch.Pre.Add(sample.Value);
                                    }
                                    else if (ad.Profile_1.ElevationInch.Run.Count < EndTrigger - BeginTrigger)
                                    {
                                        state = State.COLLECTION;
                                        ad.Profile_1.ElevationInch.Run.Add(sample.Value);
                                    }
                                    else
                                    {
                                        state = State.POST_RUN;
                                        ad.Profile_1.ElevationInch.Post.Add(sample.Value);
                                    }
                                    break;
                                }
                            // Same as identifier 17, for Profile_2; identifiers 49, 65 and 81
                            // repeat it for Profile_3, Profile_4 and Profile_5.
                            case 33:
                                {
                                    if (ad.Profile_2 == null)
                                    {
                                        break;
                                    }
                                    if (resolution != sample.Resolution)
                                    {
                                        sample = new Sample(new SampleDescript(sample.Identifier, resolution), sample.Data);
                                    }
                                    if (ad.Profile_2.ElevationInch.Pre.Count < BeginTrigger)
                                    {
                                        state = State.PRE_RUN;
                                        ad.Profile_2.ElevationInch.Pre.Add(sample.Value);
                                    }
                                    else if (ad.Profile_2.ElevationInch.Run.Count < EndTrigger - BeginTrigger)
                                    {
                                        state = State.COLLECTION;
                                        ad.Profile_2.ElevationInch.Run.Add(sample.Value);
                                    }
                                    else
                                    {
                                        state = State.POST_RUN;
                                        ad.Profile_2.ElevationInch.Post.Add(sample.Value);
                                    }
                                    break;
                                }
                            case 49:
                                {
                                    if (ad.Profile_3 == null)
                                    {
                                        break;
                                    }
                                    if (resolution != sample.Resolution)
                                    {
                                        sample = new Sample(new SampleDescript(sample.Identifier, resolution), sample.Data);
                                    }
                                    if (ad.Profile_3.ElevationInch.Pre.Count < BeginTrigger)
                                    {
                                        state = State.PRE_RUN;
                                        ad.Profile_3.ElevationInch.Pre.Add(sample.Value);
                                    }
                                    else if (ad.Profile_3.ElevationInch.Run.Count < EndTrigger - BeginTrigger)
                                    {
                                        state = State.COLLECTION;
                                        ad.Profile_3.ElevationInch.Run.Add(sample.Value);
                                    }
                                    else
                                    {
                                        state = State.POST_RUN;
                                        ad.Profile_3.ElevationInch.Post.Add(sample.Value);
                                    }
                                    break;
                                }
                            case 65:
                                {
                                    if (ad.Profile_4 == null)
                                    {
                                        break;
                                    }
                                    if (resolution != sample.Resolution)
                                    {
                                        sample = new Sample(new SampleDescript(sample.Identifier, resolution), sample.Data);
                                    }
                                    if (ad.Profile_4.ElevationInch.Pre.Count < BeginTrigger)
                                    {
                                        state = State.PRE_RUN;
                                        ad.Profile_4.ElevationInch.Pre.Add(sample.Value);
                                    }
                                    else if (ad.Profile_4.ElevationInch.Run.Count < EndTrigger - BeginTrigger)
                                    {
                                        state = State.COLLECTION;
                                        ad.Profile_4.ElevationInch.Run.Add(sample.Value);
                                    }
                                    else
                                    {
                                        state = State.POST_RUN;
                                        ad.Profile_4.ElevationInch.Post.Add(sample.Value);
                                    }
                                    break;
                                }
                            case 81:
                                {
                                    if (ad.Profile_5 == null)
                                    {
                                        break;
                                    }
                                    if (resolution != sample.Resolution)
                                    {
                                        sample = new Sample(new SampleDescript(sample.Identifier, resolution), sample.Data);
                                    }
                                    if (ad.Profile_5.ElevationInch.Pre.Count < BeginTrigger)
                                    {
                                        state = State.PRE_RUN;
                                        ad.Profile_5.ElevationInch.Pre.Add(sample.Value);
                                    }
                                    else if (ad.Profile_5.ElevationInch.Run.Count < EndTrigger - BeginTrigger)
                                    {
                                        state = State.COLLECTION;
                                        ad.Profile_5.ElevationInch.Run.Add(sample.Value);
                                    }
                                    else
                                    {
                                        state = State.POST_RUN;
                                        ad.Profile_5.ElevationInch.Post.Add(sample.Value);
                                    }
                                    break;
                                }
                            // A speed sample carries no position of its own; its trigger is
                            // estimated from how many elevation values are stored so far.
                            case 1:
                                {
                                    if (resolution != sample.Resolution)
                                    {
                                        sample = new Sample(new SampleDescript(sample.Identifier, resolution), sample.Data);
                                    }
                                    // Takes the larger stored elevation count of the left and
                                    // right profiles, or 0 when neither exists.
                                    uint triggerCount = 0u;
                                    if (ad.ProfileLeft != null)
                                    {
                                        triggerCount = (uint)Math.Max(triggerCount, ad.ProfileLeft.ElevationInch.Pre.Count + ad.ProfileLeft.ElevationInch.Run.Count + ad.ProfileLeft.ElevationInch.Post.Count);
                                    }
                                    if (ad.ProfileRight != null)
                                    {
                                        triggerCount = (uint)Math.Max(triggerCount, ad.ProfileRight.ElevationInch.Pre.Count + ad.ProfileRight.ElevationInch.Run.Count + ad.ProfileRight.ElevationInch.Post.Count);
                                    }
                                    // When network GPS triggers are in use, the latest rebuilt GPS
                                    // trigger can raise the estimate: raw 200 after one rollover
                                    // gives 65736.
                                    bool? gpsTriggers = useGpsTriggers;
                                    if (gpsTriggers == true)
                                    {
                                        triggerCount = (uint)Math.Max(triggerCount, lastGpsTrigger + gpsRollovers * 65536);
                                    }
                                    // With triggerCount 50, BeginTrigger 100 and 0.25 ft per
                                    // trigger, location is -12.5 ft, so pre-run speeds sit at
                                    // negative distances.
                                    double location = (triggerCount - BeginTrigger) * FeetPerTrigger;
                                    // The trigger window, not the state variable, decides which
                                    // speed list gets the value.
                                    if (triggerCount < BeginTrigger)
                                    {
                                        ad.Speeds.AddPreSpeed(location, sample.Value);
                                    }
                                    else if (triggerCount < EndTrigger)
                                    {
                                        // The first collection speed is preceded by a copy of the
                                        // last pre-run speed, so the run list has a value at or
                                        // before the run start.
                                        if (ad.Speeds.CollectionValues.Count == 0 && ad.Speeds.PreRunValues.Count > 0)
                                        {
                                            ad.Speeds.AddSpeed(ad.Speeds.PreRunValues.Last().Location, ad.Speeds.PreRunValues.Last().SpeedMPH);
                                        }
                                        ad.Speeds.AddSpeed(location, sample.Value);
                                    }
                                    else
                                    {
                                        // The first post-run speed is also added to the
                                        // collection list, so interpolation has a value at or
                                        // after the last run point.
                                        if (ad.Speeds.PostRunValues.Count == 0)
                                        {
                                            ad.Speeds.AddSpeed(location, sample.Value);
                                        }
                                        ad.Speeds.AddPostSpeed(location, sample.Value);
                                    }
                                    break;
                                }
                            // Identifiers 209 to 211 only store parts; a point is produced when
                            // the fourth part (212) arrives.
                            case 209:
                                gps.GPS1 = sample.Data;
                                break;
                            case 210:
                                gps.GPS2 = sample.Data;
                                break;
                            case 211:
                                gps.GPS3 = sample.Data;
                                break;
                            case 212:
                                {
                                    gps.GPS4 = sample.Data;
                                    // When the parts are out of sync no point is added; the stored
                                    // parts stay until later samples overwrite them.
                                    if (!gps.DataSync)
                                    {
                                        break;
                                    }
                                    GPSPoint point = new GPSPoint
                                    {
                                        LatitudeDDM = gps.Latitude,
                                        LongitudeDDM = gps.Longitude,
                                        SpeedOverGroundMph = gps.SpeedOverGround,
                                        DateAndTime = gps.DateAndTime,
                                        Status = gps.Status
                                    };
                                    ad.GPS.AddPoint(point);
                                    break;
                                }
                            // Identifiers 213 to 221 place their 4 bytes at offsets 0 to 32 in
                            // steps of 4; identifier 222 writes offset 36 and decodes the record.
                            case 213:
                                Array.Copy(sample.Data, 0, gpsBuffer, 0, 4);
                                break;
                            case 214:
                                Array.Copy(sample.Data, 0, gpsBuffer, 4, 4);
                                break;
                            case 215:
                                Array.Copy(sample.Data, 0, gpsBuffer, 8, 4);
                                break;
                            case 216:
                                Array.Copy(sample.Data, 0, gpsBuffer, 12, 4);
                                break;
                            case 217:
                                Array.Copy(sample.Data, 0, gpsBuffer, 16, 4);
                                break;
                            case 218:
                                Array.Copy(sample.Data, 0, gpsBuffer, 20, 4);
                                break;
                            case 219:
                                Array.Copy(sample.Data, 0, gpsBuffer, 24, 4);
                                break;
                            case 220:
                                Array.Copy(sample.Data, 0, gpsBuffer, 28, 4);
                                break;
                            case 221:
                                Array.Copy(sample.Data, 0, gpsBuffer, 32, 4);
                                break;
                            case 222:
                                {
                                    Array.Copy(sample.Data, 0, gpsBuffer, 36, 4);
                                    // The record is decoded from the buffer as filled so far;
                                    // slices that did not arrive since the last record are still
                                    // zero.
                                    GpsNetworkModule pkt = new GpsNetworkModule
                                    {
                                        Data = gpsBuffer
                                    };
                                    GPSPoint networkPoint = new GPSPoint
                                    {
                                        DateAndTime = pkt.DateAndTime,
                                        LatitudeDDM = pkt.Latitude,
                                        LongitudeDDM = pkt.Longitude,
                                        SpeedOverGroundMph = pkt.SpeedOverGround,
                                        NewGPSFormat = true,
                                        GGA = pkt.GGA,
                                        RMC = pkt.RMC,
                                        Status = pkt.Status,
                                        CourseOverGroundDegrees = pkt.CourseOverGround,
                                        ElevationMeters = pkt.Elevation,
                                        Geoid = pkt.Geoid,
                                        MagneticVariation = pkt.MagneticVariation,
                                        Satellites = pkt.Satellites,
                                        HDOP = pkt.HDOP
                                    };
                                    // A drop in trigger counts as a rollover only when at least 3
                                    // raw points exist. With fewer, the points are cleared and the
                                    // counter starts over, so an early reset adds no 65536.
                                    // Example: last 65530, new 10 with 5 points gives one rollover
                                    // and a sequence of 65546.
                                    if (pkt.Trigger < lastGpsTrigger)
                                    {
                                        if (ad.GPS.RawPoints.Count < 3)
                                        {
                                            ad.GPS.RawPoints.Clear();
                                        }
                                        else
                                        {
                                            gpsRollovers++;
                                        }
                                    }
                                    lastGpsTrigger = pkt.Trigger;
                                    // Decided once: GPS triggers are used only when neither
                                    // Profile_1 nor Profile_2 has collection locations.
                                    if (!useGpsTriggers.HasValue)
                                    {
                                        useGpsTriggers = ((ad.Profile_1 != null && ad.Profile_1.CollectionLocations.Length != 0) ? new bool?(false) : ((ad.Profile_2 != null && ad.Profile_2.CollectionLocations.Length != 0) ? new bool?(false) : new bool?(true)));
                                    }
                                    // A zero trigger before any rollover takes its sequence from
                                    // the largest total location count of Profile_1 or Profile_2.
                                    if (pkt.Trigger == 0 && gpsRollovers == 0 && useGpsTriggers.Value)
                                    {
                                        uint locationCount = 0u;
                                        if (ad.Profile_1 != null)
                                        {
                                            locationCount = Math.Max(locationCount, (uint)(ad.Profile_1.FullPreRunLocations.Length + ad.Profile_1.CollectionLocations.Length + ad.Profile_1.FullPostRunLocations.Length));
                                        }
                                        if (ad.Profile_2 != null)
                                        {
                                            locationCount = Math.Max(locationCount, (uint)(ad.Profile_2.FullPreRunLocations.Length + ad.Profile_2.CollectionLocations.Length + ad.Profile_2.FullPostRunLocations.Length));
                                        }
                                        networkPoint.TriggerSequence = locationCount;
                                    }
                                    else
                                    {
                                        networkPoint.TriggerSequence = (uint)(pkt.Trigger + gpsRollovers * 65536);
                                    }
                                    // Distance from the run start in feet, computed like a speed
                                    // sample's location.
                                    double distance = (networkPoint.TriggerSequence - BeginTrigger) * FeetPerTrigger;
                                    // The corrected distance subtracts the GPS offset and adds
                                    // (DmiDelaySeconds - GpsDelaySeconds) times the speed in ft/s:
                                    // a 0.3 s difference at 88 ft/s adds 26.4 ft. The second field
                                    // keeps the same value without the time term.
                                    networkPoint.DistanceFeet = distance - meta.GpsOffsetFeet + (meta.DmiDelaySeconds - meta.GpsDelaySeconds) * networkPoint.SpeedOverGroundMph * Conversions.MPH_TO_FPS;
                                    networkPoint.DistanceFeetNoTimeCorrection = distance - meta.GpsOffsetFeet;
                                    ad.GPS.AddPoint(networkPoint);
                                    // The variable is given a new array rather than cleared, so
                                    // the array handed to the decoded record is not written again
                                    // here.
                                    gpsBuffer = new byte[40];
                                    break;
                                }
                            // The value is read and discarded; nothing is stored for this
                            // identifier.
                            case 223:
                                { _ = sample.Value; break; }
                            case 196:
                                gpsDmiSample.CalibrationScale = sample.Value;
                                break;
                            // Byte 0 is cast to the quality enum and byte 1 holds the OBD2 state.
                            case 195:
                                gpsDmiSample.OBD2State = sample.Data[1];
                                gpsDmiSample.GpsQuality = (ProGpsDmiQuality)sample.Data[0];
                                break;
                            case 194:
                                gpsDmiSample.OutputSpeedKph = sample.Value;
                                break;
                            case 193:
                                gpsDmiSample.Obd2SpeedKph = sample.Value;
                                break;
                            case 207:
                                {
                                    // A drop in trigger counts as a rollover only after more than
                                    // 10 samples are stored. This keeps early resets from adding a
                                    // false 65536.
                                    if (ad.GpsDmiSamples.Count > 10 && sample.ValueUInt32 < lastDmiTrigger)
                                    {
                                        dmiRollovers++;
                                    }
                                    // Only the low 16 bits are kept for the next comparison,
                                    // matching the 16-bit counter.
                                    lastDmiTrigger = (ushort)sample.ValueUInt32;
                                    // The rollover product is computed as long before the cast to
                                    // uint, so large rollover counts do not overflow int.
                                    uint trigger = (uint)(sample.ValueUInt32 + dmiRollovers * 65536L);
                                    // A zero trigger is replaced by the larger total elevation
                                    // count of Profile_1 or Profile_2.
                                    if (trigger != 0)
                                    {
                                        // The GPS delay correction multiplies a kph value by a
                                        // kph-to-ft/s factor.
                                        gpsDmiSample.StationFt = ((double)trigger - BeginTrigger) * FeetPerTrigger - meta.GpsDelaySeconds * gpsDmiSample.OutputSpeedKph * Conversions.KPH_TO_FPS;
                                        gpsDmiSample.Trigger = trigger;
                                        // Only samples whose station is strictly greater than the
                                        // last stored one are kept, so the list stays increasing;
                                        // others are dropped.
                                        if (ad.GpsDmiSamples.Count == 0 || gpsDmiSample.StationFt > ad.GpsDmiSamples.Last().StationFt)
                                        {
                                            ad.GpsDmiSamples.Add(gpsDmiSample);
                                        }
                                    }
                                    else
                                    {
                                        uint profile1Count = 0u;
                                        uint profile2Count = 0u;
                                        if (ad.Profile_1 != null)
                                        {
                                            profile1Count = (uint)(ad.Profile_1.ElevationInch.Pre.Count + ad.Profile_1.ElevationInch.Run.Count + ad.Profile_1.ElevationInch.Post.Count);
                                        }
                                        if (ad.Profile_2 != null)
                                        {
                                            profile2Count = (uint)(ad.Profile_2.ElevationInch.Pre.Count + ad.Profile_2.ElevationInch.Run.Count + ad.Profile_2.ElevationInch.Post.Count);
                                        }
                                        uint maxCount = Math.Max(profile1Count, profile2Count);
                                        gpsDmiSample.StationFt = ((double)maxCount - BeginTrigger) * FeetPerTrigger - meta.GpsDelaySeconds * gpsDmiSample.OutputSpeedKph * Conversions.KPH_TO_FPS;
                                        gpsDmiSample.Trigger = maxCount;
                                        if (ad.GpsDmiSamples.Count == 0 || gpsDmiSample.StationFt > ad.GpsDmiSamples.Last().StationFt)
                                        {
                                            ad.GpsDmiSamples.Add(gpsDmiSample);
                                        }
                                    }
                                    // A fresh object is started whether or not the last one was
                                    // stored, so fields from a dropped sample do not carry into
                                    // the next.
                                    gpsDmiSample = new GpsDmiSample();
                                    break;
                                }
                            // Identifiers 29, 45, 61, 77 and 93 add a ProX alarm to Profile_1 to
                            // Profile_5, all at ad.DistanceFeet rather than a position from the
                            // stream.
                            case 29:
                                ad.Profile_1.AddAlarm(ProfileAlarmSource.ProX, ad.DistanceFeet);
                                break;
                            case 45:
                                ad.Profile_2.AddAlarm(ProfileAlarmSource.ProX, ad.DistanceFeet);
                                break;
                            case 61:
                                ad.Profile_3.AddAlarm(ProfileAlarmSource.ProX, ad.DistanceFeet);
                                break;
                            case 77:
                                ad.Profile_4.AddAlarm(ProfileAlarmSource.ProX, ad.DistanceFeet);
                                break;
                            case 93:
                                ad.Profile_5.AddAlarm(ProfileAlarmSource.ProX, ad.DistanceFeet);
                                break;
                            // Identifiers 30, 46, 62, 78 and 94 add Profiler alarms to Profile_1
                            // to Profile_5 in the same way.
                            case 30:
                                ad.Profile_1.AddAlarm(ProfileAlarmSource.Profiler, ad.DistanceFeet);
                                break;
                            case 46:
                                ad.Profile_2.AddAlarm(ProfileAlarmSource.Profiler, ad.DistanceFeet);
                                break;
                            case 62:
                                ad.Profile_3.AddAlarm(ProfileAlarmSource.Profiler, ad.DistanceFeet);
                                break;
                            case 78:
                                ad.Profile_4.AddAlarm(ProfileAlarmSource.Profiler, ad.DistanceFeet);
                                break;
                            case 94:
                                ad.Profile_5.AddAlarm(ProfileAlarmSource.Profiler, ad.DistanceFeet);
                                break;
                            // Identifiers 31, 47, 63, 79 and 95 add User alarms to Profile_1 to
                            // Profile_5 in the same way.
                            case 31:
                                ad.Profile_1.AddAlarm(ProfileAlarmSource.User, ad.DistanceFeet);
                                break;
                            case 47:
                                ad.Profile_2.AddAlarm(ProfileAlarmSource.User, ad.DistanceFeet);
                                break;
                            case 63:
                                ad.Profile_3.AddAlarm(ProfileAlarmSource.User, ad.DistanceFeet);
                                break;
                            case 79:
                                ad.Profile_4.AddAlarm(ProfileAlarmSource.User, ad.DistanceFeet);
                                break;
                            case 95:
                                ad.Profile_5.AddAlarm(ProfileAlarmSource.User, ad.DistanceFeet);
                                break;
                            // The error code recorded is the identifier itself, at
                            // ad.DistanceFeet.
                            case 7:
                                ad.Events.AddError(ad.DistanceFeet, (ushort)sample.Identifier);
                                break;
                            // Identifier 2 is consumed with no effect; any other unlisted
                            // identifier is only written to the console.
                            case 2:
                                break;
                            default:
                                Console.WriteLine((int)sample.Identifier);
                                break;
                        }

                    }
                    catch (Exception ex)
                    {
                        // A failure in one sample is logged and parsing resumes with the next
                        // 5-byte record.
                        Console.WriteLine("ParseData - " + ex.Message);
                    }
                }

                //force the speeds array to be dmi triggered
                Speeds speeds = new Speeds();
                // Each GPS-DMI sample's station is moved back by the distance covered in
                // DmiDelaySeconds at its speed, and its speed is converted from kph to mph; its
                // trigger chooses the pre-run, run or post-run list.
                if (ad.GpsDmiSamples.Count > 0)
                {
                    foreach (GpsDmiSample dmiSample in ad.GpsDmiSamples)
                    {
                        if (dmiSample.Trigger < BeginTrigger)
                        {
                            speeds.AddPreSpeed(dmiSample.StationFt - DmiDelaySeconds * dmiSample.OutputSpeedKph * Conversions.KPH_TO_FPS, dmiSample.OutputSpeedKph * Conversions.KPH_TO_MPH);
                        }
                        else if (dmiSample.Trigger < EndTrigger)
                        {
                            speeds.AddSpeed(dmiSample.StationFt - DmiDelaySeconds * dmiSample.OutputSpeedKph * Conversions.KPH_TO_FPS, dmiSample.OutputSpeedKph * Conversions.KPH_TO_MPH);
                        }
                        else
                        {
                            speeds.AddPostSpeed(dmiSample.StationFt - DmiDelaySeconds * dmiSample.OutputSpeedKph * Conversions.KPH_TO_FPS, dmiSample.OutputSpeedKph * Conversions.KPH_TO_MPH);
                        }
                    }
                }
                // Each present profile is shifted using ad.Speeds plus either the DMI-based
                // speeds, when they hold more than one collection value, or ad.Speeds again.
                // YOffset is converted from millimeters to inches, and the delay passed is
                // DmiDelaySeconds plus GpsDelaySeconds, or zero when DmiDelaySeconds is zero.
                ad.Profile_1?.DigitalShiftData(ad.Profile_1.DigitalDelaySec, ad.Speeds, (speeds.CollectionValues.Count > 1) ? speeds : ad.Speeds, ad.Profile_1.YOffset * Conversions.MILLIMETERS_TO_INCHES, (DmiDelaySeconds != 0.0) ? (DmiDelaySeconds + meta.GpsDelaySeconds) : 0.0);
                ad.Profile_2?.DigitalShiftData(ad.Profile_2.DigitalDelaySec, ad.Speeds, (speeds.CollectionValues.Count > 1) ? speeds : ad.Speeds, ad.Profile_2.YOffset * Conversions.MILLIMETERS_TO_INCHES, (DmiDelaySeconds != 0.0) ? (DmiDelaySeconds + meta.GpsDelaySeconds) : 0.0);
                ad.Profile_3?.DigitalShiftData(ad.Profile_3.DigitalDelaySec, ad.Speeds, (speeds.CollectionValues.Count > 1) ? speeds : ad.Speeds, ad.Profile_3.YOffset * Conversions.MILLIMETERS_TO_INCHES, (DmiDelaySeconds != 0.0) ? (DmiDelaySeconds + meta.GpsDelaySeconds) : 0.0);
                ad.Profile_4?.DigitalShiftData(ad.Profile_4.DigitalDelaySec, ad.Speeds, (speeds.CollectionValues.Count > 1) ? speeds : ad.Speeds, ad.Profile_4.YOffset * Conversions.MILLIMETERS_TO_INCHES, (DmiDelaySeconds != 0.0) ? (DmiDelaySeconds + meta.GpsDelaySeconds) : 0.0);
                ad.Profile_5?.DigitalShiftData(ad.Profile_5.DigitalDelaySec, ad.Speeds, (speeds.CollectionValues.Count > 1) ? speeds : ad.Speeds, ad.Profile_5.YOffset * Conversions.MILLIMETERS_TO_INCHES, (DmiDelaySeconds != 0.0) ? (DmiDelaySeconds + meta.GpsDelaySeconds) : 0.0);
                // Each loss or recovery of GPS in the GPS-DMI samples becomes a marker with type
                // code GPSDMI_Dropout (208) or GPSDMI_Recovery (209) at its distance from start.
                if (AddGpsDropoutEvents)
                {
                    // The dropout and recovery searches each receive their own array copy of the
                    // stored GPS-DMI samples.
                    foreach (double dropout in GpsDmiSample.FindGpsDropouts(ad.GpsDmiSamples.ToArray()))
                    {
                        ad.Events.AddMarker(new Marker
                        {
                            LocationFeetFromStart = dropout,
                            TypeCode = (ushort)EventType.GPSDMI_Dropout,
                            Comment = "Pro GPS-DMI",
                            Description = "Lost GPS"
                        });
                    }
                    foreach (double recovery in GpsDmiSample.FindGpsRecoveries(ad.GpsDmiSamples.ToArray()))
                    {
                        ad.Events.AddMarker(new Marker
                        {
                            LocationFeetFromStart = recovery,
                            TypeCode = (ushort)EventType.GPSDMI_Recovery,
                            Comment = "Pro GPS-DMI",
                            Description = "Recovered GPS"
                        });
                    }
                }
            }
            catch (Exception outerEx)
            {
                // An exception outside the per-sample handler, such as in the profile shifts,
                // stops the remaining steps and is only logged.
                Console.WriteLine("ParseData2 - " + outerEx.Message);
            }
        }

    }
}
