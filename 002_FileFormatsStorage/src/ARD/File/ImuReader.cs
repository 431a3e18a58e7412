/*
 * Reads a binary IMU log: a length-prefixed XML ImuHeader, then fixed-size records whose size
 * depends on whether the IMU type reports attitude. The 16-bit counter of each record is unwrapped
 * by CalculateAdjustedCount and divided by the header's sample rate to give seconds. Read gathers
 * samples and any attitudes into ImuData and can push speeds by station. Export writes the same
 * records to CSV. Read's delay and accelerometer scale defaults can be replaced through
 * ValueOverrides.
 */
using FenveDor;
using FenveDor.Orientation;
using FileFormatsStorage.ARD.Header;
using Packets.DigitalNetworkModules;
using System;
using System.Collections.Generic;
using System.Globalization;
using System.IO;
using System.Xml.Serialization;

namespace FileFormatsStorage.ARD.File
{
    internal class ImuReader
    {
        internal static
        ImuData Read(MemoryStream ms, double triggersPerFoot, double beginTrigger, double endTrigger, Speeds spd, GPSPoints gps, bool invertXYZ, ValueOverrides vo)
        {
            byte[] b0 = new byte[2];
            ms.Read(b0, 0, 2);

            byte[] mh = new byte[BitConverter.ToUInt16(b0, 0)];
            ms.Read(mh, 0, mh.Length);

            double delayAdjustmentMs = -0.0187729738578939; // Adjust for 20ms delay on MachineARD records: diff_0.1592373 / sampacc_8.479999 = 0.018772973857893960833098351862694112117666913524774 
            // A ValueOverrides entry replaces the default delay; with no overrides object the
            // default stays.
            delayAdjustmentMs = vo?.GetOverrideValude(OverrideKey.ImuDelayMilliseconds, delayAdjustmentMs) ?? delayAdjustmentMs;

            double imuAccelerometerScale = 1.00691666666667;
            // The same rule applies to the accelerometer scale, which is passed to every
            // ImuSample.
            imuAccelerometerScale = vo?.GetOverrideValude(OverrideKey.ImuAccelerometerScale, imuAccelerometerScale) ?? imuAccelerometerScale;

            ImuHeader imuHeader = new ImuHeader();

            // If the XML header fails to parse, this fallback with rate 1.0 and no delay is kept,
            // and imuHeader stays a default instance.
            ImuData data = new ImuData(imuHeader.ImuType, 1.0, 0.0);

            try
            {
                using (MemoryStream msi = new MemoryStream(mh))
                {
                    XmlSerializer serializer = new XmlSerializer(typeof(ImuHeader));
                    imuHeader = ((ImuHeader)serializer.Deserialize(msi));
                    data = new ImuData(imuHeader.ImuType, imuHeader.SampleRateHz, delayAdjustmentMs);
                }
            }
            catch (Exception ex)
            {
                Console.WriteLine("Profile > Deserialize - " + ex.Message);
            }

            EpsonCharacteristic epsonCharacteristic = EpsonCharacteristic.GetCharacteristic(imuHeader.ImuType);
            // The record size follows the IMU type, extended when it reports attitude and standard
            // otherwise.
            mh = new byte[epsonCharacteristic.Attitude ?
                ImuSample.ExtendedLength : ImuSample.StandardLength];

            int rollovers = 0; // wraps of the counter so far
            int firstCount = -1; // no count seen yet
            // Starts at 0 so the first record's count is never counted as a wrap.
            ushort lastCount = 0;

            List<ImuSample> samples = new List<ImuSample>();
            List<ImuOrientation> orientations = new List<ImuOrientation>();
            while (ms.Position < ms.Length)
            {
                try
                {
                    // The stream position advances before parsing, so a record that throws below
                    // is skipped and the loop goes on to the next one.
                    ms.Read(mh, 0, mh.Length);
                    IsmTimeDomainImuFile file = new IsmTimeDomainImuFile(mh);

                    // adjust the counter such that its never the same and always increases
                    double seconds = CalculateAdjustedCount(file.Count,
                        ref lastCount, ref firstCount, ref rollovers) / imuHeader.SampleRateHz;


                    ImuSample sample = new ImuSample(seconds, epsonCharacteristic, mh, imuAccelerometerScale);
                    samples.Add(sample);

                    // Orientation is added only when the record holds one that parses.
                    if (ImuOrientation.TryParse(mh, seconds, out ImuOrientation io))
                    {
                        orientations.Add(io);
                    }

                    if (spd != null)
                    {
                        // Station is measured from BeginTrigger; trigger 1100 with BeginTrigger
                        // 1000 at 4 triggers per foot gives 25 ft.
                        double feet = (sample.TriggerSequence - beginTrigger) / triggersPerFoot;
                        spd?.AddSpeed(feet, sample.SpeedMph);
                    }
                }
                catch { }
            }

            data.Samples = new ImuSamples(samples.ToArray());
            // With no orientations, Attitudes keeps whatever ImuData's constructor gave it.
            if(orientations.Count > 0)
                data.Attitudes = new ImuOrientations(orientations.ToArray());

            return data;
        }

        internal static
        void Export(MemoryStream ms, string path, bool invertXYZ)
        {
            try
            {
                // Creates or overwrites the CSV at path; the outer catch hides any failure to open
                // it.
                StreamWriter sw = new StreamWriter(path);
                sw.WriteLine("TriggerSequence,Count,Time,Temperature,SpeedMph,GyroX,GyroY,GyroZ,AcclX,AcclY,AcclZ,Pitch,Roll,Yaw");

                #region Deserialize header
                byte[] b0 = new byte[2];
                ms.Read(b0, 0, 2);

                byte[] mh = new byte[BitConverter.ToUInt16(b0, 0)];
                ms.Read(mh, 0, mh.Length);

                ImuHeader imuHeader = new ImuHeader();
                // Export uses no delay adjustment, and each sample below uses a scale of 1, so
                // values can differ from Read's.
                ImuData data = new ImuData(imuHeader.ImuType, 1.0, 0.0);

                try
                {
                    using (MemoryStream msi = new MemoryStream(mh))
                    {
                        XmlSerializer serializer = new XmlSerializer(typeof(ImuHeader));
                        imuHeader = ((ImuHeader)serializer.Deserialize(msi));
                        data = new ImuData(imuHeader.ImuType, imuHeader.SampleRateHz, 0.0);
                    }
                }
                catch (Exception ex)
                {
                    Console.WriteLine("Profile > Deserialize - " + ex.Message);
                }
                #endregion

                EpsonCharacteristic epsonCharacteristic = EpsonCharacteristic.GetCharacteristic(imuHeader.ImuType);

                mh = new byte[epsonCharacteristic.Attitude ?
                    ImuSample.ExtendedLength : ImuSample.StandardLength];

                int rollovers = 0; // wraps of the counter so far
                int firstCount = -1; // no count seen yet
                ushort imuLast = 0;

                while (ms.Position < ms.Length)
                {
                    try
                    {
                        ms.Read(mh, 0, mh.Length);
                        IsmTimeDomainImuFile file = new IsmTimeDomainImuFile(mh);

                        // adjust the counter such that its never the same and always increases
                        uint count = CalculateAdjustedCount(file.Count, ref imuLast, ref firstCount, ref rollovers);
                        double seconds = count / imuHeader.SampleRateHz;

                        ImuSample sample = new ImuSample(seconds, epsonCharacteristic, mh, 1);
                        bool q = ImuOrientation.TryParse(mh, seconds, out ImuOrientation io);

                        // InvariantCulture keeps decimal points as '.' whatever the machine's
                        // locale.
                        sw.WriteLine(string.Format(CultureInfo.InvariantCulture, "{0},{1},{2},{3:N2},{4:N2},{5},{6},{7},{8},{9},{10},{11},{12},{13}", sample.TriggerSequence, count, seconds, 
                            sample.Temperature, sample.SpeedMph, sample.XGyro_DegSec, sample.YGyro_DegSec, sample.ZGyro_DegSec, sample.XAccl_G, sample.YAccl_G, sample.ZAccl_G, io.Pitch, io.Roll, io.Yaw));
                    }
                    catch { }
                }
                // Flushes and closes the file only when the loop ends without an exception
                // escaping.
                sw.Close();
            }
            catch { }
        }

        /// <summary>
        /// Turns a wrapping 16-bit counter into a count that only increases. The first count seen
        /// becomes zero, and each drop below the previous count is treated as one wrap of
        /// ushort.MaxValue + 1. For example, with zero = 65000, a reading of 10 after 65530 gives 10 -
        /// 65000 + 65536 = 546.
        /// </summary>
        static private uint CalculateAdjustedCount(ushort count, ref ushort prev, ref int zero, ref int rollover)
        {
            // Only the first call sets zero, since zero starts at -1.
            if (zero < 0)
                zero = count;

            // Only a drop counts as a wrap, so a count equal to the previous one gives the same
            // adjusted value again.
            if (count < prev)
                rollover++;

            int tmp = count - zero + (rollover * (ushort.MaxValue + 1));

            // Stored so the next call can detect a wrap.
            prev = count;

            return (uint)tmp;
        }
    }
}
