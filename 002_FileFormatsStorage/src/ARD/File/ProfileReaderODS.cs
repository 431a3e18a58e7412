/*
 * Decodes a binary profile stream into a Profile in one of three formats: fixed 13-byte spatial
 * records, time-domain packets sampled at trigger boundaries, and time-domain packets fed through
 * an adaptive high-pass algorithm. Each reader first collects per-sample values, then resamples
 * them at positions shifted by speed times a delay plus a vertical offset. It trims the ends so
 * the shifted positions stay inside the data, and splits samples into Pre, Run and Post by the
 * beginning and ending trigger indices while recording speeds in ad.Speeds. Exceptions are caught
 * and written out, so a stream that fails part way still leaves whatever was already added. For
 * camera and UTV devices the spatial reader then rebuilds run elevation from cross-slope-corrected
 * laser values.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;

using FenveDor;

using UnitsLib;
using FenveDor.Orientation;
using Analysis.Profile;
using Packets.DigitalNetworkModules;
using Analysis.Interpolation;
using Analysis.Filter;
using Analysis.Statistics;
using FileFormatsStorage.ARD.Header;

namespace FileFormatsStorage.ARD.File
{
    /// <summary>
    /// Holds only static methods and no state; each reader writes into the Profile and RaltalinData
    /// passed by ref and reads ms from its current position to its end.
    /// </summary>
    class ProfileReaderODS
    {
       


        /// <summary>
        /// Reads 13-byte records. Byte 0 holds alarm flags (bit 3 laser, bit 4 accelerometer, bit 5
        /// temperature), bytes 1-4 an Int32 elevation, 5-6 Int16 laser, 7-8 Int16 accelerometer,
        /// 9-10 UInt16 speed and 11-12 UInt16 temperature, each divided by its scale constant.
        /// </summary>
        internal static void ReadStandard(MetadataHeader meta, ProfileHeader ph, ref RaltalinData ad, ref Profile p, ref MemoryStream ms)
        {
            p.Algorithm = FenveDor.ProfileAlgorithm.Digital_Spatial;

            double bt = meta.BeginningTrigger;
            double et = meta.EndingTrigger;
            double delay = meta.DmiDelaySeconds;
            double Offset = meta.SystemOffsetMeter;


            List<double> time = new List<double>();
            List<double> elevation = new List<double>();
            List<double> laser = new List<double>();
            List<double> accel = new List<double>();
            List<double> speed = new List<double>();
            List<double> temp = new List<double>();


            // Starts the position at minus the beginning trigger in feet, so the beginning trigger
            // lands on 0 ft; e.g. bt = 100 at 4 triggers per foot starts at -25 ft.
            double positionFt = -bt * (1.0 / ph.TriggersPerFoot);

            // A delay in seconds scaled so that a speed in mph times it gives feet of shift; it
            // uses the header delay minus the metadata DMI delay.
            double Velocity = (ph.DigitalDelay - delay) * Conversions.MPH_TO_FPS;
            // Uses the full header delay and feeds only the per-sample difference kept in
            // adjustFromFilter.
            double SecondVelocity = ph.DigitalDelay * Conversions.MPH_TO_FPS;



            // Converts YOffset from millimetres to metres, adds the system offset in metres, then
            // converts the sum to feet; it is added to every resampling position and subtracted
            // from alarm positions.
            double VerticalOffsetFt = (ph.YOffset * Conversions.MILLIMETERS_TO_METERS + Offset) * Conversions.METERS_TO_FEET;
            if (p.Attribute == DeviceAttribute.UTV)
                VerticalOffsetFt = 0;

            // The buffer is reused for every record, so each read overwrites the previous record's
            // bytes.
            byte[] profileData = new byte[13];
            try
            {
                while (ms.Position < ms.Length)
                {
                    ms.Read(profileData, 0, profileData.Length);

                    // The time entry is added before any filtering. A gap before the first decoded
                    // record removes it again, so every list keeps the same length.
                    time.Add(positionFt);
                    // The position advances before the gap and alarm checks, so alarms are placed
                    // at the position after this record's time entry; at 4 triggers per foot each
                    // step is 0.25 ft.
                    positionFt += (1.0 / ph.TriggersPerFoot);

                    // Bytes 5 to 8 all set to 0xFF mark a gap, and the previous values are
                    // repeated. A gap before any decoded record has nothing to repeat and is
                    // skipped, and the run bounds move back with it so that they stay on the same
                    // records.
                    if (profileData[5] == 255 && profileData[6] == 255 && profileData[7] == 255 && profileData[8] == 255)
                    {
                        if (elevation.Count == 0)
                        {
                            time.RemoveAt(time.Count - 1);
                            bt--;
                            et--;
                            continue;
                        }
                        elevation.Add(elevation.Last());
                        laser.Add(laser.Last());
                        accel.Add(accel.Last());
                        speed.Add(speed.Last());
                        temp.Add(temp.Last());
                        continue;
                    }
                    else
                    {
                        // At most one alarm is raised per record, with laser taking priority over
                        // accelerometer and accelerometer over temperature. The first decoded
                        // record never raises one because elevation is still empty.
                        if ((profileData[0] & (1 << 3)) != 0 && elevation.Count > 0)
                        {
                            p.AlarmList.Add(new ProfileAlarm(ProfileAlarmSource.Laser, positionFt - VerticalOffsetFt));
                        }
                        else if ((profileData[0] & (1 << 4)) != 0 && elevation.Count > 0)
                        {
                            p.AlarmList.Add(new ProfileAlarm(ProfileAlarmSource.Accelerometer, positionFt - VerticalOffsetFt));
                        }
                        else if ((profileData[0] & (1 << 5)) != 0 && elevation.Count > 0)
                        {
                            p.AlarmList.Add(new ProfileAlarm(ProfileAlarmSource.Temperature, positionFt - VerticalOffsetFt));
                        }

                        // Elevation also has the header bias in inches subtracted. BitConverter
                        // reads in the machine's byte order.
                        elevation.Add((BitConverter.ToInt32(profileData, 1) / Constants.PROFILE_SCALE_IN) - ph.BiasInch);
                        laser.Add(BitConverter.ToInt16(profileData, 5) / Constants.LASER_SCALE_IN);
                        accel.Add(BitConverter.ToInt16(profileData, 7) / Constants.ACCELEROMETER_SCALE_G);
                        speed.Add(BitConverter.ToUInt16(profileData, 9) / Constants.SPEED_SCALE_MPH);
                        temp.Add(BitConverter.ToUInt16(profileData, 11) / Constants.TEMPERATURE_SCALE_F);
                    }

                }
            }
            catch (Exception ex)
            {
                // An exception ends decoding, and the lists keep the records already added.
                Console.WriteLine(ex);
            }

            // A non-positive ending trigger, or one past the decoded count, is replaced by the
            // count, so the Run section then extends to the last sample.
            if (et <= 0 | et > elevation.Count) et = elevation.Count;
            try
            {
                // Zeroing this removes the speed-dependent shift for UTV devices, leaving only the
                // vertical offset.
                if (p.Attribute == DeviceAttribute.UTV)
                    Velocity = 0;

                // With five or fewer samples no spline is built and the elevation, laser and
                // accelerometer channels get no new values.
                if (time.Count > 5)
                {
                    double[] x = time.ToArray();
                    CubicSpline elevationSpline = new CubicSpline(x, elevation.ToArray(), false);
                    CubicSpline laserSpline = new CubicSpline(x, laser.ToArray(), false);
                    CubicSpline accelSpline = new CubicSpline(x, accel.ToArray(), false);
                    CubicSpline temperatureSpline = new CubicSpline(x, temp.ToArray(), false);
                    // The speed series is low-pass filtered with parameter 24 at the profile
                    // sample rate; the copy is indexed in step with time.
                    List<double> filtered = new List<double>(Butterworth.LowPassCopy(24, p.SampleRate, speed.ToArray()));
                    p.SpeedMph = new ProfileChannel<float>();
                    p.TemperatureF = new ProfileChannel<float>();

                    // The shifts at the first and last samples set the trimming limits: positions
                    // must lie above the first time plus any positive shift and below the last
                    // time minus the shift's magnitude. E.g. time ending at 500 ft with a 1.5 ft
                    // end shift gives a limit of 498.5 ft.
                    double firstSpeedFt = filtered.First() * Velocity + VerticalOffsetFt;
                    double lastSpeedFt = filtered.Last() * Velocity + VerticalOffsetFt;
                    double firstDistanceFt = time.First() + ((firstSpeedFt > 0) ? firstSpeedFt : 0);
                    double lastDistanceFt = time.Last() - ((lastSpeedFt > 0) ? lastSpeedFt : -lastSpeedFt);
                    // The rounded trigger bounds are compared with record indices, not with
                    // positions.
                    int intBt = (int)Math.Round(bt, 0);
                    int intEt = (int)Math.Round(et, 0);
                    List<double> adjustFromFilter = new List<double>();
                    for (int i = 0; i < time.Count; i++)
                    {
                        // Each sample is read from the splines at its own position plus the speed
                        // shift and offset. E.g. time 10 ft, filtered speed 50 mph, Velocity 0.02
                        // and offset 0.5 ft give 11.5 ft.
                        double splineValue = time[i] + (filtered[i] * Velocity) + VerticalOffsetFt;
                        // Equals minus filtered speed times the DMI delay converted by MPH_TO_FPS;
                        // its mean is stored at the end of the loop.
                        adjustFromFilter.Add((filtered[i] * Velocity) - filtered[i] * SecondVelocity);
                        if (splineValue > firstDistanceFt && splineValue < lastDistanceFt)
                        {
                            // Indices below the beginning trigger go to Pre, those up to the
                            // ending trigger go to Run, and later ones go to Post. Speeds use the
                            // unfiltered value at the unshifted time, and pre-run speeds are kept
                            // only beyond -500 ft.
                            if (i < intBt)
                            {
                                p.ElevationInch.Pre.Add((elevationSpline.Interpolate(splineValue)));
                                p.LaserInch.Pre.Add(laserSpline.Interpolate(splineValue));
                                p.AccelerometerG.Pre.Add(accelSpline.Interpolate(splineValue));
                                p.TemperatureF.Pre.Add((float)(temperatureSpline.Interpolate(splineValue)));
                                if (p.SpeedMph != null) p.SpeedMph.Pre.Add((float)speed[i]);
                                if (time[i] > -500)
                                    ad.Speeds.AddPreSpeed(time[i], speed[i]);

                            }
                            else if (i <= intEt)
                            {

                                p.ElevationInch.Run.Add(elevationSpline.Interpolate(splineValue));
                                p.LaserInch.Run.Add(laserSpline.Interpolate(splineValue));
                                p.AccelerometerG.Run.Add(accelSpline.Interpolate(splineValue));
                                p.TemperatureF.Run.Add((float)(temperatureSpline.Interpolate(splineValue)));
                                if (p.SpeedMph != null) p.SpeedMph.Run.Add((float)speed[i]);

                                ad.Speeds.AddSpeed(time[i], speed[i]);
                            }
                            else if (splineValue < lastDistanceFt)
                            {
                                p.ElevationInch.Post.Add((elevationSpline.Interpolate(splineValue)));
                                p.LaserInch.Post.Add(laserSpline.Interpolate(splineValue));
                                p.AccelerometerG.Post.Add(accelSpline.Interpolate(splineValue));
                                p.TemperatureF.Post.Add((float)(temperatureSpline.Interpolate(splineValue)));
                                if (p.SpeedMph != null) p.SpeedMph.Post.Add((float)speed[i]);
                                ad.Speeds.AddPostSpeed(time[i], speed[i]);
                            }

                        }
                    }

                    // adjustFromFilter holds one entry per sample, and this branch requires more
                    // than five samples, so it is never empty here.
                    p.ZaldaTix361Error = adjustFromFilter.Average();


                }
            }
            catch (Exception ex)
            {
                Console.WriteLine(ex);
            }


            // This step runs after resampling, including when resampling threw, and rewrites the
            // Run channels in place.
            if (p.Attribute == DeviceAttribute.CAMERA || p.Attribute == DeviceAttribute.UTV)
            {
                p.ExtraAttributes.Add("MeasuredCrossSlopeDegrees", meta.CrossSlopeDegrees.ToString());

                double avgTemp = p.TemperatureF.Run.Average();
                double expValue = 0;
                // Evaluates a polynomial in the average run temperature with coefficients c[i] for
                // T^i; e.g. coefficients {0.1, 0.01} at 70 give 0.1 + 0.7 = 0.8.
                if (ad.ReferenceCompensation?.TempCorrections?.Length > 0)
                {
                    for (int i = 0; i < ad.ReferenceCompensation.TempCorrections.Length; i++)
                    {
                        expValue += Math.Pow(avgTemp, i) * ad.ReferenceCompensation.TempCorrections[i];
                    }
                }

                // Uses the measured cross slope negated plus the temperature term, unless an angle
                // in the comments replaces it below.
                double calcAngle = -meta.CrossSlopeDegrees + expValue;

                // Splits the comments on hyphens and spaces and parses the middle token. E.g. "A -
                // 1.5 - B" gives tokens A, 1.5, B; index 3/2 = 1 selects 1.5, so calcAngle becomes
                // -1.5 + expValue. Parsing uses the current culture.
                string[] parts = ad.Comments.Split(new[] { '-', ' ' }, StringSplitOptions.RemoveEmptyEntries);
                if (parts.Length > 0)
                {
                    double angleFromComments = 0;
                    if (double.TryParse(parts[parts.Length / 2], out angleFromComments))
                        calcAngle = -angleFromComments + expValue;
                }


                // theta is the negated angle in radians.
                double theta = (-calcAngle) * Math.PI / 180.0;

                // tan(theta) times 12 turns a location in feet into a height in inches; the second
                // value is sin(90° - theta), which equals cos(theta).
                double trig = Math.Tan(theta) * Conversions.FEET_TO_INCHES;
                double sin = Math.Sin(Math.PI / 2 - theta);
                // Within a fixed collection-date window the laser values are divided by a constant
                // factor; outside it they are divided by 1.
                double lasercorrection = ad.CollectedDateTime > new DateTime(2017, 1, 1) && ad.CollectedDateTime < new DateTime(2017, 11, 11) ? 12.89 : 1;

                // Assumes CollectionLocations has an entry for each Run sample at the same index.
                // Elevation becomes the cosine-corrected laser value plus location times
                // tan(theta), minus the reference compensation at that location. The accelerometer
                // and temperature Run channels are overwritten with the reference value and the
                // cross-slope term.
                for (int i = 0; i < p.ElevationInch.Run.Count; i++)
                {
                    double angleCorrectedLaser = p.LaserInch.Run[i] / lasercorrection * sin;
                    double crossSlopeCorrection = p.CollectionLocations[i] * trig;
                    double refAngle = ad.ReferenceCompensation.GetYInches(p.CollectionLocations[i]);

                    p.ElevationInch.Run[i] = angleCorrectedLaser + crossSlopeCorrection - refAngle;
                    p.AccelerometerG.Run[i] = refAngle;
                    p.TemperatureF.Run[i] = (float)crossSlopeCorrection;
                }


              double sumX = 0;


                // The fit's output in sumX times the run sample count, divided by the last
                // collection location in inches, gives the tangent of the calculated slope angle.
                TrendLine.LeastSquareFit(p.LaserInch.Run.ToArray(), out sumX);
                double calcAngleSum = sumX * p.AccelerometerG.Run.Count;

                double calcAngleDist = p.CollectionLocations.Last() * Conversions.FEET_TO_INCHES;

                double calcAngleInch = Math.Atan(calcAngleSum / calcAngleDist) * 180 / Math.PI;
                p.ExtraAttributes.Add("CalculatedrossSlopeDegrees", calcAngleInch.ToString());
                // Stores the measured cross slope minus the calculated angle.
                p.ExtraAttributes.Add("BiasSlopeDegrees", (meta.CrossSlopeDegrees - calcAngleInch).ToString());

                // Subtracting the first value makes the corrected Run elevation start at zero;
                // First throws if Run is empty.
                double first = p.ElevationInch.Run.First();

                for (int i = 0; i < p.ElevationInch.Run.Count; i++)
                {
                    p.ElevationInch.Run[i] -= first;
                }

                p.Label = string.Format("Compensation Date:{0}--Ref Angle {1:N4}°", ad.ReferenceCompensation.CalibrationDate, calcAngle);
            }
        }

        /// <summary>
        /// Reads time-domain packets, integrates every packet, and keeps a sample only where the
        /// trigger sequence has advanced by at least one divisor step. This thins the triggers so
        /// that bt and et are expressed in kept samples.
        /// </summary>
        internal static void ReadStandardTime(MetadataHeader meta, ProfileHeader ph, ref RaltalinData ad, ref Profile p, ref System.IO.MemoryStream ms)
        {
            p.Algorithm = FenveDor.ProfileAlgorithm.Digital_Temporal_Standard;

            uint divisor = (uint)ph.SampleDivisor;
            double bt = meta.BeginningTrigger / divisor;
            double et = meta.EndingTrigger / divisor;
            double delay = meta.DmiDelaySeconds;
            double offset = meta.SystemOffsetMeter;


            List<float> distance = new List<float>();
            List<float> laser = new List<float>();
            List<float> accel = new List<float>();
            List<float> speed = new List<float>();
            List<float> temp = new List<float>();


            double velocity = (ph.DigitalDelay - delay) * Conversions.MPH_TO_FPS;
            double verticalOffsetFoot = (ph.YOffset * Conversions.MILLIMETERS_TO_METERS + offset) * Conversions.METERS_TO_FEET;

            double[] filtered = new double[0];
            List<double> time = new List<double>();
            try
            {
                // A high-pass period that is not positive is replaced by 63 seconds.
                double collectionHighPass = ph.CollectionHighPassSeconds > 0 ? ph.CollectionHighPassSeconds : 63;
                Integration integration = new Integration(ph.InternalSamplesPerSecond, collectionHighPass);

                ushort cnt = 0;
                // Starting at -1 lets a sequence of divisor - 1 or more trigger first. triggerSec
                // then grows by the divisor, not to the packet's sequence; e.g. with divisor 2,
                // sequence 0 is skipped (diff 1), sequence 1 triggers (diff 2) and the next
                // threshold is 1.
                long triggerSec = -1;
                bool quit = false;
                List<int> iFilter = new List<int>();
                List<double> aList = new List<double>();
                byte[] profileData = new byte[TimeDomainProfilePacket.FileLength];
                while (ms.Position < ms.Length && !quit)
                {
                    ms.Read(profileData, 0, profileData.Length);

                    TimeDomainProfilePacket profilePacket = new TimeDomainProfilePacket(profileData, ++cnt);
                    // aList gets one integrated value per packet, whether or not it triggers;
                    // iFilter records which of those entries belong to kept samples.
                    aList.Add(integration.Integrate(profilePacket.AccelerometerInSec2, profilePacket.LaserInch, profilePacket.SpeedInSec));
                    bool trigger = (long)profilePacket.LongTriggerSecquence > triggerSec;
                    if (trigger && ((uint)(((long)profilePacket.LongTriggerSecquence - triggerSec) / divisor)) > 0)
                    {
                        iFilter.Add(aList.Count - 1);
                        // The position comes from the number of kept samples so far; e.g. with bt
                        // 40 at 4 triggers per foot the tenth kept sample (count 10) is at -7.5
                        // ft.
                        double currentTime = (time.Count - bt) / ph.TriggersPerFoot;
                        time.Add(currentTime);
                        triggerSec += divisor;
                        quit = false;

                        // As in the spatial reader, at most one alarm is recorded per kept sample,
                        // with laser first, and none on the first sample.
                        if (profilePacket.Events.LaserAlarm && laser.Count > 0)
                        {
                            p.AlarmList.Add(new ProfileAlarm(ProfileAlarmSource.Laser, currentTime - verticalOffsetFoot));
                        }
                        else if (profilePacket.Events.AccelerometerAlarm && accel.Count > 0)
                        {
                            p.AlarmList.Add(new ProfileAlarm(ProfileAlarmSource.Accelerometer, currentTime - verticalOffsetFoot));
                        }
                        else if (profilePacket.Events.TemperatureAlarm && temp.Count > 0)
                        {
                            p.AlarmList.Add(new ProfileAlarm(ProfileAlarmSource.Temperature, currentTime - verticalOffsetFoot));
                        }

                        laser.Add((float)profilePacket.LaserInch);
                        accel.Add((float)profilePacket.AccelerometerG);
                        temp.Add((float)profilePacket.TemperatureF);
                        speed.Add((float)profilePacket.SpeedMph);
                        distance.Add((float)currentTime);

                    }
                }
                // filteredList starts as the same list object as aList; the reverse high-pass runs
                // over all packets with the integration's cutoff before values are picked at the
                // kept samples.
                var partialHighPass = new HighPassLegacy(ph.InternalSamplesPerSecond, integration.CutoffWavelength);
                var filteredList = aList;
                partialHighPass.ReverseFilter(ref filteredList);
                // One filtered value per kept sample, in step with time and distance.
                filtered = new double[iFilter.Count];
                {
                    int lastIndex = filteredList.Count - 1;
                    for (int i = 0; i < iFilter.Count; i++)
                    {
                        int idx = iFilter[i];
                        if (idx < 0)
                        {
                            idx = 0;
                        }
                        if (idx > lastIndex)
                        {
                            idx = lastIndex;
                        }
                        filtered[i] = filteredList[iFilter[i]];
                    }
                }


                p.ReverseFilterApplied = true;
                // Marks that the collection filter was set in seconds rather than feet.
                p.CollectionFilterFt = -1;
                p.CollectionFilterSeconds = collectionHighPass;

            }
            catch (Exception ex)
            {
                // If this block fails, filtered may be shorter than time, and the clamp below
                // limits et to its length.
                Console.WriteLine(ex);
            }




            // Clamps et to the number of filtered values, as the spatial reader does with
            // elevation.
            if (et <= 0 | et > filtered.Length) et = filtered.Length;
            try
            {
                if (p.Attribute == DeviceAttribute.UTV)
                    velocity = 0;

                if (time.Count > 5)
                {
                    // time and distance hold the same positions, in double and float; elevation is
                    // interpolated from the high-passed integrated values and the other channels
                    // from raw packet values.
                    CubicSpline elevationSpline = new CubicSpline(time.ToArray(), filtered.ToArray(), false);
                    float[] x = distance.ToArray();
                    CubicSplineFloat laserSpline = new CubicSplineFloat(x, laser.ToArray(), false);
                    CubicSplineFloat accelSpline = new CubicSplineFloat(x, accel.ToArray(), false);
                    CubicSplineFloat temperatureSpline = new CubicSplineFloat(x, temp.ToArray(), false);
                    List<double> filteredspeed = new List<double>(Butterworth.LowPassCopy(24, p.SampleRate, speed.ToArray()));
                    p.SpeedMph = new ProfileChannel<float>();
                    p.TemperatureF = new ProfileChannel<float>();

                    double firstSpeedFt = filteredspeed.First() * velocity + verticalOffsetFoot;
                    double lastSpeedFt = filteredspeed.Last() * velocity + verticalOffsetFoot;
                    double firstDistanceFt = distance.First() + ((firstSpeedFt > 0) ? firstSpeedFt : 0);
                    double lastDistanceFt = distance.Last() - ((lastSpeedFt > 0) ? lastSpeedFt : -lastSpeedFt);
                    int intBt = (int)Math.Round(bt, 0);
                    int intEt = (int)Math.Round(et, 0);
                    for (int i = 0; i < distance.Count; i++)
                    {
                        // The shifted position is built as in the spatial reader, from the
                        // filtered speed times the delay plus the offset.
                        double splineValue = distance[i] + (filteredspeed[i] * velocity) + verticalOffsetFoot;
                        if (splineValue > firstDistanceFt && splineValue < lastDistanceFt)
                        {
                            if (i < intBt)
                            {
                                p.ElevationInch.Pre.Add((elevationSpline.Interpolate(splineValue)));
                                p.LaserInch.Pre.Add(laserSpline.Interpolate(splineValue));
                                p.AccelerometerG.Pre.Add(accelSpline.Interpolate(splineValue));
                                p.TemperatureF.Pre.Add((float)(temperatureSpline.Interpolate(splineValue)));
                                if (p.SpeedMph != null) p.SpeedMph.Pre.Add(speed[i]);
                                if (distance[i] > -500)
                                    ad.Speeds.AddPreSpeed(distance[i], speed[i]);

                            }
                            else if (i <= intEt)
                            {

                                p.ElevationInch.Run.Add(elevationSpline.Interpolate(splineValue));
                                p.LaserInch.Run.Add(laserSpline.Interpolate(splineValue));
                                p.AccelerometerG.Run.Add(accelSpline.Interpolate(splineValue));
                                p.TemperatureF.Run.Add((float)(temperatureSpline.Interpolate(splineValue)));
                                if (p.SpeedMph != null) p.SpeedMph.Run.Add(speed[i]);

                                ad.Speeds.AddSpeed(distance[i], speed[i]);
                            }
                            else if (splineValue < distance.Last())
                            {
                                p.ElevationInch.Post.Add((elevationSpline.Interpolate(splineValue)));
                                p.LaserInch.Post.Add(laserSpline.Interpolate(splineValue));
                                p.AccelerometerG.Post.Add(accelSpline.Interpolate(splineValue));
                                p.TemperatureF.Post.Add((float)(temperatureSpline.Interpolate(splineValue)));
                                if (p.SpeedMph != null) p.SpeedMph.Post.Add(speed[i]);
                                ad.Speeds.AddPostSpeed(distance[i], speed[i]);
                            }

                        }
                    }


                }
            }
            catch (Exception ex)
            {
                Console.WriteLine(ex);
            }


        }

        /// <summary>
        /// Takes only valid packets, buffers them with a flag on trigger samples, and maps time to
        /// distance. It optionally syncs IMU data, then samples an adaptive high-pass algorithm at
        /// each trigger's time plus the electronics delay. hpf_m is passed on to that algorithm.
        /// </summary>
        internal static void ReadIntermediateTime(MetadataHeader meta, ProfileHeader ph, ref RaltalinData ad, ref Profile p, ref System.IO.MemoryStream ms, double hpf_m, ImuData imu, TimeAcetometerHeightBuffer aux)
        {
            p.Algorithm = FenveDor.ProfileAlgorithm.Digital_Temporal_Intermediate;

            uint divisor = (uint)ph.SampleDivisor;
            double bt = meta.BeginningTrigger / divisor;
            double et = meta.EndingTrigger / divisor;
            double delay = meta.DmiDelaySeconds;
            double offset = meta.SystemOffsetMeter;
            double triggersPerFoot = meta.TriggersPerFoot;
            // electronicsDelay stays in seconds for shifting sample times, and otherDelay is its
            // mph-to-feet form for shifting positions.
            double electronicsDelay = ph.DigitalDelay - delay;
            double otherDelay = electronicsDelay * Conversions.MPH_TO_FPS;
            double previousVerticalOffsetFt = (ph.YOffset * Conversions.MILLIMETERS_TO_METERS + offset) * Conversions.METERS_TO_FEET;
            uint triggerInternal = 0;

            byte[] profileData = new byte[TimeDomainProfilePacket.FileLength];
            try
            {
                ushort cnt = 0;
                ulong internalCounter = 0;
                List<int> iFilter = new List<int>();


                IProfileAlgorithm pa;
                // Buffer limit in triggers: the ending trigger plus the pre/post-run length,
                // rounded up. E.g. 4000 + 50 ft × 4 = 4200. Later triggers still add iFilter
                // entries, and those point at the last sample pushed.
                int maxX = (int)Math.Ceiling(meta.EndingTrigger + (p.PrePostRun * triggersPerFoot));
                // The buffer is disposed when this block ends, so the algorithm is built from it
                // inside the block.
                using (TimeAcetometerHeightBuffer buff = new TimeAcetometerHeightBuffer())
                {
                    TimeDistance dBuffer = new TimeDistance();

                    while (ms.Position < ms.Length)
                    {
                        ms.Read(profileData, 0, profileData.Length);

                        TimeDomainProfilePacket profilePacket = new TimeDomainProfilePacket(profileData, ++cnt);
                        if (profilePacket.IsValid)
                        {

                            // triggerInternal starts at 0 and grows by the divisor; with divisor
                            // 4, packets at sequences of at least 0, 4, 8 and so on mark triggers.
                            bool triggerBool = ((profilePacket.LongTriggerSecquence >= triggerInternal));
                            // internalCounter also counts invalid packets, so skipped packets
                            // leave gaps in time rather than shifting later samples earlier.
                            double timeSeconds = internalCounter / ph.InternalSamplesPerSecond;
                            if (iFilter.Count < maxX)
                            {
                                buff.Push(
                                    timeSeconds,
                                    profilePacket.AccelerometerMeterSec2,
                                    profilePacket.LaserMeterWithError,
                                    profilePacket.SpeedMetersPerSec,
                                    (float)profilePacket.TemperatureC,
                                    triggerBool);
                            }
                            if (triggerBool)
                            {
                                iFilter.Add(buff.Count - 1);
                                // Distance counts kept triggers, so the first trigger is at
                                // 1/triggersPerFoot feet.
                                double distance = iFilter.Count / triggersPerFoot;
                                dBuffer.Push(timeSeconds, distance);
                                triggerInternal += divisor;
                            }

                        }
                        internalCounter++;
                    }
                    if (imu != null)
                    {
                        // The middle IMU sample's trigger, converted to feet, is looked up in the
                        // time-distance map. The difference from the IMU's own time becomes its
                        // delay; e.g. 12.5 s against 12.3 s shifts the IMU by 0.2 s.
                        ImuSample sample = imu.Samples.Values[imu.Samples.Values.Length / 2];
                        uint sampleTrigger = sample.TriggerSequence;
                        double sampleTime = sample.Seconds;
                        double dt = dBuffer.TimeSeconds(sampleTrigger * ad.FeetPerTrigger);
                        double delay_s = (sampleTime - dt);
                        imu.SyncTime(delay_s);
                        pa = new StandardHighPassAdaptive(buff.ToArray(dBuffer, imu.Samples, imu.Attitudes, imu.DelayMilliseconds), hpf_m);
                    }
                    else
                    {
                        pa = new StandardHighPassAdaptive(buff.ToArray(dBuffer, 0), hpf_m);
                    }
                }


                if (pa != null)
                {
                    if (p.Attribute == DeviceAttribute.UTV)
                        otherDelay = 0;

                    if (iFilter.Count > 5)
                    {
                        p.SpeedMph = new ProfileChannel<float>();
                        p.TemperatureF = new ProfileChannel<float>();

                        // Positions of the first and last triggers relative to the beginning
                        // trigger. The trimming limits are rounded inward to whole feet.
                        double preFirst = -bt / ph.TriggersPerFoot;
                        double postLast = ((iFilter.Count - bt) / ph.TriggersPerFoot);

                        double firstSpeedFt = pa.SpeedFirst * otherDelay + previousVerticalOffsetFt;
                        double lastSpeedFt = pa.SpeedLast * otherDelay + previousVerticalOffsetFt;
                        double firstTimeSectionFt = Math.Ceiling(preFirst + ((firstSpeedFt > 0) ? firstSpeedFt : 0));
                        double lastTimeSectionFt = Math.Floor(postLast - ((lastSpeedFt > 0) ? lastSpeedFt : -lastSpeedFt));
                        int intBt = (int)Math.Round(bt, 0);
                        int intEt = (int)Math.Round(et, 0);
                        for (int i = 0; i < iFilter.Count; i++)
                        {
                            // The loop stops at the first trigger whose buffer index lies past the
                            // algorithm's time array.
                            int idx = iFilter[i];
                            if (idx >= 0)
                            {
                                if (idx >= pa.XSeconds.Length)
                                {
                                    break;
                                }
                            }
                            double timeSeconds = pa.XSeconds[idx] + electronicsDelay;
                            // The first out value fills elevation, the third the laser channel,
                            // and the second the accelerometer channel.
                            pa.GetValues(timeSeconds, out double laser, out double accel, out double scratch, out double speed, out float temp);
                            // Position relative to the beginning trigger; e.g. i = 140, intBt =
                            // 100 at 4 triggers per foot gives 10 ft.
                            double sectionFt = (i - intBt) / triggersPerFoot;
                            double splineValue = sectionFt + (speed * otherDelay) + previousVerticalOffsetFt;
                            if (splineValue > firstTimeSectionFt && splineValue < lastTimeSectionFt)
                            {
                                if (i < intBt)
                                {
                                    p.ElevationInch.Pre.Add(laser);
                                    p.LaserInch.Pre.Add(scratch);
                                    p.AccelerometerG.Pre.Add(accel);
                                    p.TemperatureF.Pre.Add(temp);
                                    // Pre-run speeds are recorded at the shifted position, while
                                    // Run and Post speeds use sectionFt.
                                    ad.Speeds.AddPreSpeed(splineValue, speed);

                                }
                                else if (i <= intEt)
                                {

                                    p.ElevationInch.Run.Add(laser);
                                    p.LaserInch.Run.Add(scratch);
                                    p.AccelerometerG.Run.Add(accel);
                                    p.TemperatureF.Run.Add(temp);

                                    ad.Speeds.AddSpeed(sectionFt, speed);
                                }
                                else if (splineValue < postLast)
                                {
                                    p.ElevationInch.Post.Add(laser);
                                    p.LaserInch.Post.Add(scratch);
                                    p.AccelerometerG.Post.Add(accel);
                                    p.TemperatureF.Post.Add(temp);
                                    ad.Speeds.AddPostSpeed(sectionFt, speed);
                                }

                            }
                        }

                        p.ReverseFilterApplied = true;
                        // Reports the algorithm's cutoff wavelength in feet, or 600 for any other
                        // algorithm type, with zero seconds.
                        p.CollectionFilterFt = pa is StandardHighPassAdaptive ? (pa as StandardHighPassAdaptive).CutOffWavelengthFeet : 600;
                        p.CollectionFilterSeconds = 0;
                    }
                }
            }
            catch (Exception ex)
            {
                // Errors are reported through the global writer by source and message, and
                // channels already filled are kept.
                RaltalinProGlobal.Write(ex.Source, ex.Message);
            }
        }
        /// <summary>
        /// Averages y over the half-open window (min, max], either by list index or, when triggers
        /// is given, by the trigger value at each index. E.g. min 2 and max 5 take indices 3, 4 and
        /// 5. It returns NaN when nothing falls inside the window.
        /// </summary>
        private static double IndexRange(int min, int max, List<float> y, List<uint> triggers = null)
        {
            List<float> list = new List<float>();
            if (triggers == null)
            {
                for (int i = 0; i < y.Count; i++)
                {
                    if ((i > min && i <= max)) list.Add(y[i]);
                }
            }
            else
            {
                for (int i = 0; i < triggers.Count; i++)
                {
                    if (triggers[i] > min && triggers[i] <= max)
                        list.Add(y[i]);
                }
            }
            return (list.Count > 0) ? list.Average() : double.NaN;
        }



    }
}
