/*
 * Reads a text COM-port log and turns it into IMU data on the run record, then builds a simulated
 * profile from that IMU data. Read takes the bracketed first line as the port function, and only
 * INSPVA goes on to parse the remaining lines. ParseINSPVA maps each record's timestamp to a
 * trigger through ad.GPS, so GPS points must already be loaded. GenerateProfile depends on ad.IMU
 * samples, attitudes and velocities being filled first. It builds a time-to-distance model and
 * runs a high-pass filter over corrected acceleration and laser height. It then samples the filter
 * once per trigger into Pre, Run and Post sections.
 */
using FenveDor;
using FileFormatsStorage.ARD.Header;
using Packets.NMEA;
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using UnitsLib;

namespace FileFormatsStorage.ARD.File
{
    internal class ComReader
    {
        #region Methods
        /// <summary>
        /// Fills ad only when the log's first line names the INSPVA function; any other header
        /// leaves ad untouched.
        /// </summary>
        internal static
        void Read(MemoryStream ms, ref RaltalinData ad)
        {
            #region Deserialize header to get port function.
            StreamReader reader = new StreamReader(ms);

            string header = reader.ReadLine();

            // A stream with no lines gives a null header, so nothing is read.
            if (header != null && header.StartsWith("[") && header.EndsWith("]"))
            {
                // Strips the surrounding brackets, so "[INSPVA]" becomes "INSPVA".
                header = header.Substring(1, header.Length - 2);
                ComLoggingFunction clf;
                // The return value is not checked, so an unknown name leaves clf at the enum's
                // default value.
                Enum.TryParse(header, out clf);

                switch (clf)
                {
                    // Undefined and NMEA logs are recognised but no data is taken from them.
                    case ComLoggingFunction.Undefined:
                        break;
                    case ComLoggingFunction.NMEA:
                        break;
                    case ComLoggingFunction.INSPVA:
                        // [START_OF_HEADER][SYSTEM][COM_PORT][INSPVA]\n

                        ParseINSPVA(reader, ref ad);
                        break;
                    default:
                        break;
                }
            }

            #endregion
        }

        /// <summary>
        /// Needs ad.IMU already loaded; it reads Samples, Attitudes and Velocities and takes the
        /// last sample's trigger as the profile length.
        /// </summary>
        internal static
        Profile GenerateProfile(eODS o, RaltalinData ad, Analysis.Interpolation.CubicSpline laser, double xOffset)
        {
            var p = new Profile(o, new SampleDescript(), ad.FeetPerTrigger, 0, 0,  DeviceType.PROFILER_GENERAL, DeviceAttribute.COMPOSITE, xOffset, 0);
            // Appends to the label set by the constructor rather than replacing it.
            p.Label += "TPS [Simulated]";

            p.XOffset = xOffset;

            // build distance model used for high pass filtering
            Analysis.Profile.TimeDistance td = new Analysis.Profile.TimeDistance();
            // Distance here is counted from trigger zero, not from BeginTrigger, so it lines up
            // with the i * SampleSpacing lookup in the output loop.
            foreach (var imuSample in ad.IMU.Samples.Values)
            {
                double s = imuSample.Seconds;
                double d = imuSample.TriggerSequence * ad.FeetPerTrigger;
                td.Push(s, d);
            }

            // build the filter used to remove the 'bumps'
            Analysis.Profile.TimeAcetometerHeightBuffer taheBuff = new Analysis.Profile.TimeAcetometerHeightBuffer();
            // This pass must run after td is complete, because each sample's distance comes from
            // td.DistanceFeet.
            foreach (var imuSample in ad.IMU.Samples.Values)
            {
                double pitch, roll, yaw;
                ad.IMU.Attitudes.TryGetValues(imuSample.Seconds, out pitch, out roll, out yaw);

                double xvel, yvel, zvel; ad.IMU.Velocities.TryGetValues(imuSample.Seconds, out xvel, out yvel, out zvel);

                double delta = 2.0 / 1000.0; // 2 ms hardcoded. Close enough, imu has better precision
                double xVelB, yVelB, zVelB; ad.IMU.Velocities.TryGetValues(imuSample.Seconds - delta, out xVelB, out yVelB, out zVelB);

                // Rotating by negative pitch and roll removes the vehicle's tilt, so v.z is the
                // acceleration along true vertical in g.
                Analysis.Statistics.Vector3 v = (new Analysis.Statistics.Vector3(imuSample.XAccl_G, imuSample.YAccl_G, imuSample.ZAccl_G)).Rotate(-pitch, -roll, 0);
                double acclMotionCorrected = v.z;

                double dist = td.DistanceFeet(imuSample.Seconds);

                // The sign is flipped and 1 g is added before conversion to m/s², so a z reading
                // of -1 g (at rest) becomes 0; laser height is read at the sample's distance and
                // converted from inches, speed from mph, temperature from Fahrenheit to Celsius.
                taheBuff.Push(imuSample.Seconds,
                    -(acclMotionCorrected + 1) * Conversions.G_TO_METERS_PER_SECOND_SQ,
                    laser.Interpolate(dist) * Conversions.INCHES_TO_METERS, imuSample.SpeedMph * Conversions.MILES_PER_HOUR_TO_M_PER_SEC,
                    (float)UnitConverter.Convert(imuSample.Temperature, TemperatureUnits.Fahrenheit, TemperatureUnits.Celsius), false);

            }
            // The filter takes the whole buffered series at once, so every sample must be pushed
            // before this line.
            Analysis.Profile.StandardHighPassAdaptive hpaa = new Analysis.Profile.StandardHighPassAdaptive(taheBuff.ToArray(td, 0), 0);

            // Occasionally the MachineArd listed as doing samples includes GPS and DMI data samples as well
            // Also the IMU listes an intermittant gap at the end. Just test against the IMU.
            uint lastTrigger = Enumerable.Last(ad.IMU.Samples.Values).TriggerSequence;

            {
                // These outputs are overwritten by each GetValues call inside the loop.
                double elevation = 0, accel = 0, height = 0, speed = 0;
                float temperature = 0;

                // One profile point per trigger, from 0 up to but not including the last IMU
                // trigger.
                for (int i = 0; i < (long)lastTrigger; i++)
                {

                    // Distance is relative to BeginTrigger, so pre-run points are negative; with
                    // BeginTrigger 100 and 0.5 ft per trigger, i = 90 gives -5 ft.
                    double dist = (i - ad.BeginTrigger) * ad.FeetPerTrigger;
                    // The trigger's distance from zero is turned back into a time through td, and
                    // the filter is read at that time.
                    hpaa.GetValues(td.TimeSeconds(i * p.SampleSpacing), out elevation, out accel, out height, out speed, out temperature);

                    // Triggers below BeginTrigger go to Pre, those from BeginTrigger up to but not
                    // including EndTrigger go to Run, and the rest go to Post; speeds are split
                    // the same way.
                    if (i < ad.BeginTrigger)
                    {
                        p.ElevationInch.Pre.Add(elevation);
                        p.LaserInch.Pre.Add(height);
                        p.AccelerometerG.Pre.Add(accel);
                        p.TemperatureF.Pre.Add(temperature);
                        ad.Speeds.AddPreSpeed(dist, speed);
                        
                    }
                    else if (i < ad.EndTrigger)
                    {
                        p.ElevationInch.Run.Add(elevation);
                        p.LaserInch.Run.Add(height);
                        p.AccelerometerG.Run.Add(accel);
                        p.TemperatureF.Run.Add(temperature);
                        ad.Speeds.AddSpeed(dist, speed);
                    }
                    else
                    {
                        p.ElevationInch.Post.Add(elevation);
                        p.LaserInch.Post.Add(height);
                        p.AccelerometerG.Post.Add(accel);
                        p.TemperatureF.Post.Add(temperature);
                        ad.Speeds.AddPostSpeed(dist, speed);
                    }
                }
            }

            p.ReverseFilterApplied = true;
            return p;
        }
        #endregion

        #region Parsers
        /// <summary>
        /// Reads lines until the first empty line or the end of the stream.
        /// </summary>
        private static void ParseINSPVA(StreamReader sr, ref RaltalinData ad)
        {
            List<FenveDor.Orientation.ImuSample> orientation = new List<FenveDor.Orientation.ImuSample>();
            List<FenveDor.Orientation.ImuOrientation> imuPitchRoll = new List<FenveDor.Orientation.ImuOrientation>();
            List<FenveDor.Orientation.ImuVelocity> imuVelocity = new List<FenveDor.Orientation.ImuVelocity>();

            // Time zero is the timestamp of the first accepted record, whether it is a RAWIMUSA or
            // an INSPVAA line; all later seconds are measured from it.
            DateTime? centerAxis = null; // time stamp of imu records

            for (string line = sr.ReadLine(); !string.IsNullOrEmpty(line); line = sr.ReadLine())
            {
                #region RAWIMUSA
                // #RAWIMUSA,COM1,0,48.5,FINE,1395,501856.000,0288,15830,38,-3089,-3527,65503; Time, DeltaX, DeltaY, DeltaZ, XAccel, YAccel, ZAccel, Temp
                // #RAWIMUSA,week,seconds,status,IMUCount,GPSTime,XGyroDeltaVelocity,YGyroDeltaVelocity,ZGyroDeltaVelocity,YAccelDeltaVelocity,ZAccelDeltaVelocity,-XAccelDeltaVelocity,TemperatureC
                // XGyroDeltaVelocity is in counts. Scale with XYZGyroScale

                if (line.StartsWith("%RAWIMUSA"))
                {
                    // A raw record is kept only when GPS maps its time to a positive trigger, and
                    // only then can it set time zero.
                    RawimusaSample rs = new RawimusaSample(line);

                    long trigger = ad.GPS.TimeToTrigger(rs.DateAndTime);
                    if (trigger > 0)
                    {
                        if (!centerAxis.HasValue)
                            centerAxis = rs.DateAndTime;
                        double seconds = (rs.DateAndTime - centerAxis.Value).TotalSeconds;

                        orientation.Add(new FenveDor.Orientation.ImuSample(seconds, (uint)trigger, rs.XGyroDegreeSec,
                            rs.YGyroDegreeSec, rs.ZGyroDegreeSec, rs.XAccelMeterSqrSec, rs.YAccelMeterSqrSec, rs.ZAccelMeterSqrSec));
                    }
                }
                #endregion

                #region INSPVAA
                // The NMEA branch below is an else of this test, so a line starting with "$" is
                // checked only after it fails the INSPVAA test.
                if (line.StartsWith("#INSPVAA"))
                {
                    InspvaSample iss = new InspvaSample(line);
                    if (iss.IsValid)
                    {
                        // Unlike raw records, an INSPVAA record sets time zero before its trigger
                        // is checked, even if it is then dropped.
                        long trigger = ad.GPS.TimeToTrigger(iss.DateAndTime);

                        if (!centerAxis.HasValue)
                            centerAxis = iss.DateAndTime;
                        double seconds = (iss.DateAndTime - centerAxis.Value).TotalSeconds;

                        if (trigger > 0)
                        {
                            // Roll is stored with its sign flipped; pitch and azimuth are kept as
                            // given.
                            imuPitchRoll.Add(new FenveDor.Orientation.ImuOrientation(seconds, (uint)trigger, iss.Pitch, -iss.Roll, iss.Azimuth));

                            imuVelocity.Add(new FenveDor.Orientation.ImuVelocity(seconds, (uint)trigger, iss.NorthVelocity, iss.EastVelocity, iss.UpVelocity));

                        }
                    }
                }
                #endregion

                #region NMEA
                else if (line.StartsWith("$"))
                {
                    GgaSample gga = new GgaSample(line);
                    bool x = gga.IsValid;
                }
                #endregion
            }

            // A kind the log holds no record of keeps what an earlier part of the run gave it.
            if (orientation.Count > 0) ad.IMU.Samples = new FenveDor.Orientation.ImuSamples(orientation.ToArray());
            if (imuPitchRoll.Count > 0) ad.IMU.Attitudes = new FenveDor.Orientation.ImuOrientations(imuPitchRoll.ToArray());
            if (imuVelocity.Count > 0) ad.IMU.Velocities = new FenveDor.Orientation.ImuVelocities(imuVelocity.ToArray());
        }
        #endregion
    }
}
