/*
 * Reads the SPAN inertial section of a recording, or exports it to CSV. Read and Export both parse
 * a length-prefixed SpanHeader and then loop over type-tagged packets, keeping only the INSPVAS
 * and RAWIMUSX packets whose trigger sequence is not zero. Read turns the raw IMU packets into
 * ImuSample values, with time relative to the first packet and acceleration in g, and turns the
 * INSPVAS packets into orientations and velocities corrected by the header's pitch and roll zeros.
 * It stores all of these on the RaltalinData passed in. The two Write methods write already-parsed
 * packet lists to CSV files named after the recording path.
 */
using FenveDor;
using FenveDor.Orientation;
using FileFormatsStorage.ARD.Header;
using Packets.DigitalNetworkModules;
using System;
using System.Collections.Generic;
using System.Globalization;
using System.IO;

namespace FileFormatsStorage.ARD.File
{
    class SpanReader
    {
        internal static void Read(MemoryStream ms, ref RaltalinData ad)
        {
            byte[] buffer = new byte[2];
            ms.Read(buffer, 0, 2);
            // The header is preceded by a 2-byte length read with BitConverter. If the header
            // fails to deserialize, nothing is read after it and the data object is left
            // unchanged.
            UInt16 headerLength = BitConverter.ToUInt16(buffer, 0);
            buffer = new byte[headerLength];
            ms.Read(buffer, 0, buffer.Length);
            SpanHeader sh;
            if (SpanHeader.Deserialize(buffer, out sh))
            {
                List<SPANNetModRAWIMUSX> rawimu = new List<SPANNetModRAWIMUSX>();
                List<SPANNetModINSPVAS> inspva = new List<SPANNetModINSPVAS>();
                buffer = new byte[SPANNetModINSPVAS.Length];
                byte[] bufferIMU = new byte[SPANNetModRAWIMUSX.Length];

                BinaryReader br = new BinaryReader(ms);
                while (br.BaseStream.Position < br.BaseStream.Length)
                {
                    // The type byte has already been consumed, so it is written back into byte 0
                    // before the rest of the packet is read. This gives each packet constructor
                    // the full packet.
                    DnmType type = (DnmType)br.ReadByte();
                    switch (type)
                    {
                        case DnmType.SPAN_INSPVAS:
                            buffer[0] = (byte)type;
                            br.Read(buffer, 1, buffer.Length - 1);
                            SPANNetModINSPVAS inspvaPacket = new SPANNetModINSPVAS(buffer);
                            if (inspvaPacket.TriggerSequence != 0)
                            {
                                inspva.Add(inspvaPacket);
                            }
                            break;
                        case DnmType.SPAN_RAWIMUSX:
                            bufferIMU[0] = (byte)type;
                            br.Read(bufferIMU, 1, bufferIMU.Length - 1);
                            SPANNetModRAWIMUSX rawimuPacket = new SPANNetModRAWIMUSX(bufferIMU);
                            if (rawimuPacket.TriggerSequence != 0)
                            {
                                rawimu.Add(rawimuPacket);
                            }
                            break;
                        default:
                            // An unknown type byte is skipped by itself, and the next byte is then
                            // read as a possible type.
                            continue;
                    }
                }

                ad.IMU.ImuType = "SPAN";
                ad.IMU.PitchAdjustmentDegrees = sh.PitchZero;
                ad.IMU.RollAdjustmentDegrees = sh.RollZero;
                ad.IMU.Samples = new ImuSamples(PopulateImuSamples(rawimu));
                PopulateOrientation(inspva, out ImuOrientation[] o, out ImuVelocity[] v, sh.PitchZero, sh.RollZero);
                ad.IMU.Attitudes = new ImuOrientations(o);
                ad.IMU.Velocities = new ImuVelocities(v);
                // The rate comes from the gap between the first two raw IMU packets. For example,
                // a gap of 0.005 s gives 200 Hz. With fewer than two packets the rate is 0.
                ad.IMU.SampleRateHz = rawimu.Count > 1 ? 1 / (rawimu[1].GNSSTime - rawimu[0].GNSSTime).TotalSeconds : 0;
                if (rawimu.Count > 0)
                {
                    // The IMU type enum name with underscores replaced by spaces is added to the
                    // label, for example "SPAN (X Y)".
                    string imuDescription = rawimu[0].IMU_Type.ToString().Replace("_", " ");
                    if (!String.IsNullOrWhiteSpace(imuDescription))
                        ad.IMU.ImuType = String.Format("SPAN ({0})", imuDescription);
                }
            }
        }

        internal static void Export(MemoryStream ms, string path_inspva, string path_rawimu)
        {
            byte[] buffer = new byte[2];
            ms.Read(buffer, 0, 2);
            UInt16 headerLength = BitConverter.ToUInt16(buffer, 0);
            buffer = new byte[headerLength];
            ms.Read(buffer, 0, buffer.Length);
            SpanHeader sh;
            if (SpanHeader.Deserialize(buffer, out sh))
            {
                buffer = new byte[SPANNetModINSPVAS.Length];
                byte[] bufferIMU = new byte[SPANNetModRAWIMUSX.Length];
                // A single start time is shared by both CSVs. It is set from the first kept packet
                // of either type, so time columns in both files are milliseconds from the same
                // origin.
                DateTime start = DateTime.MinValue;
                TextWriter twInspva = new StreamWriter(path_inspva);
                TextWriter twRawimu = new StreamWriter(path_rawimu);

                twInspva.WriteLine("TriggerSequence,GNSSTime,INSStatus,Latitude,Longitude,Pitch,Roll,Azimuth,NorthVelocity,EastVelocity,UpVelocity,VelocityMagnitude");
                twRawimu.WriteLine("TriggerSequence,GNSSTime,IMUtemperature,XGyroDegreeSec,YGyroDegreeSec,ZGyroDegreeSec,XAccelMeterSqrSec,YAccelMeterSqrSec,ZAccelMeterSqrSec");

                BinaryReader br = new BinaryReader(ms);
                while (br.BaseStream.Position < br.BaseStream.Length)
                {
                    DnmType type = (DnmType)br.ReadByte();
                    switch (type)
                    {
                        case DnmType.SPAN_INSPVAS:
                            buffer[0] = (byte)type;
                            br.Read(buffer, 1, buffer.Length - 1);
                            SPANNetModINSPVAS inspvaPacket = new SPANNetModINSPVAS(buffer);
                            if (inspvaPacket.TriggerSequence != 0)
                            {
                                if (start == DateTime.MinValue)
                                {
                                    start = inspvaPacket.GNSSTime;
                                }
                                // InvariantCulture keeps a period as the decimal separator no
                                // matter what the machine's locale is.
                                twInspva.WriteLine(String.Format(CultureInfo.InvariantCulture, "{0},{1},{2},{3},{4},{5},{6},{7},{8},{9},{10},{11}",
                                    inspvaPacket.TriggerSequence, (inspvaPacket.GNSSTime - start).TotalMilliseconds, inspvaPacket.INSStatus.ToString(), inspvaPacket.Latitude, inspvaPacket.Longitude, inspvaPacket.Pitch, inspvaPacket.Roll, inspvaPacket.Azimuth, inspvaPacket.NorthVelocity, inspvaPacket.EastVelocity, inspvaPacket.UpVelocity, inspvaPacket.VelocityMagnitude
                                ));
                            }
                            break;
                        case DnmType.SPAN_RAWIMUSX:
                            bufferIMU[0] = (byte)type;
                            br.Read(bufferIMU, 1, bufferIMU.Length - 1);
                            SPANNetModRAWIMUSX rawimuPacket = new SPANNetModRAWIMUSX(bufferIMU);
                            if (rawimuPacket.TriggerSequence != 0)
                            {
                                if (start == DateTime.MinValue)
                                {
                                    start = rawimuPacket.GNSSTime;
                                }
                                twRawimu.WriteLine(String.Format(CultureInfo.InvariantCulture, "{0},{1},{2},{3},{4},{5},{6},{7},{8}"
                                    , rawimuPacket.TriggerSequence, (rawimuPacket.GNSSTime - start).TotalMilliseconds, rawimuPacket.IMU_Status.IMUtemperature
                                    , rawimuPacket.XGyroDegreeSec, rawimuPacket.YGyroDegreeSec, rawimuPacket.ZGyroDegreeSec
                                    , rawimuPacket.XAccelMeterSqrSec, rawimuPacket.YAccelMeterSqrSec, rawimuPacket.ZAccelMeterSqrSec));
                            }
                            break;
                        default:
                            continue;
                    }
                }
                twInspva.Close();
                twRawimu.Close();
            }
        }

        /// <summary>
        /// Time is the number of seconds since the first packet in the list. Acceleration is
        /// converted from m/s² to g. An empty list gives an empty array.
        /// </summary>
        private static ImuSample[] PopulateImuSamples(List<SPANNetModRAWIMUSX> rawimu)
        {
            ImuSample[] R = new ImuSample[rawimu.Count];
            DateTime firstTime = rawimu.Count > 0 ? rawimu[0].GNSSTime : DateTime.MaxValue;
            for (int i = 0; i < R.Length; i++)
            {
                SPANNetModRAWIMUSX e = rawimu[i];
                R[i] = new ImuSample(
                    e.GNSSTime.Subtract(firstTime).TotalSeconds
                    , e.TriggerSequence
                    , e.XGyroDegreeSec
                    , e.YGyroDegreeSec
                    , e.ZGyroDegreeSec
                    , e.XAccelMeterSqrSec * UnitsLib.Conversions.METERS_PER_SECOND_SQ_TO_G
                    , e.YAccelMeterSqrSec * UnitsLib.Conversions.METERS_PER_SECOND_SQ_TO_G
                    , e.ZAccelMeterSqrSec * UnitsLib.Conversions.METERS_PER_SECOND_SQ_TO_G
                );
            }

            return R;
        }

        /// <summary>
        /// Pitch has zeroPitch subtracted. Roll is negated before zeroRoll is subtracted: for
        /// example, Roll 1.5 and zeroRoll 0.5 give -2.0. Times are seconds since the first packet.
        /// </summary>
        private static void PopulateOrientation(List<SPANNetModINSPVAS> inspva, out ImuOrientation[] orientations, out ImuVelocity[] velocities
            , double zeroPitch = 0
            , double zeroRoll = 0)
        {
            int l = inspva.Count;
            orientations = new ImuOrientation[inspva.Count];
            velocities = new ImuVelocity[inspva.Count];
            DateTime? startTime = null;
            for (int i = 0; i < l; i++)
            {
                SPANNetModINSPVAS e = inspva[i];
                if (!startTime.HasValue)
                    startTime = e.GNSSTime;
                double t = e.GNSSTime.Subtract(startTime.Value).TotalSeconds;
                orientations[i] = new ImuOrientation(
                    t
                    , e.TriggerSequence
                    , e.Pitch - zeroPitch
                    , -e.Roll - zeroRoll
                    , e.Azimuth);
                velocities[i] = new ImuVelocity(
                    t
                    , e.TriggerSequence
                    , e.NorthVelocity
                    , e.EastVelocity
                    , e.UpVelocity);
            }
        }

        internal static void WriteINSPVASCSV(string path, List<SPANNetModINSPVAS> inspva)
        {
            // Every ".ard" in the path is removed, and then "_inspva.csv" is appended to form the
            // output file name.
            path = path.Replace(".ard", "");
            TextWriter twInspva = new StreamWriter(String.Format("{0}_inspva.csv", path));
            // Times are measured from the first packet. With an empty list the current time is
            // used, and only the header line is written.
            DateTime start = (inspva.Count > 0 ? inspva[0]?.GNSSTime : null) ?? DateTime.Now;

            twInspva.WriteLine("TriggerSequence,GNSSTime,INSStatus,Latitude,Longitude,Pitch,Roll,Azimuth,NorthVelocity,EastVelocity,UpVelocity,VelocityMagnitude");
            foreach (SPANNetModINSPVAS inspvaPacket in inspva)
            {
                // No culture is passed here, so numbers are formatted with the current culture,
                // unlike the output from Export.
                twInspva.WriteLine(String.Format("{0},{1},{2},{3},{4},{5},{6},{7},{8},{9},{10},{11}",
                    inspvaPacket.TriggerSequence, (inspvaPacket.GNSSTime - start).TotalMilliseconds, inspvaPacket.INSStatus.ToString(), inspvaPacket.Latitude, inspvaPacket.Longitude, inspvaPacket.Pitch, inspvaPacket.Roll, inspvaPacket.Azimuth, inspvaPacket.NorthVelocity, inspvaPacket.EastVelocity, inspvaPacket.UpVelocity, inspvaPacket.VelocityMagnitude
                ));
            }
            twInspva.Close();
        }

        internal static void WriteRAWIMUSXCSV(string path, List<SPANNetModRAWIMUSX> rawimu)
        {
            // Every ".ard" in the path is removed, and "_rawimu.csv" is appended.
            path = path.Replace(".ard", "");
            TextWriter twRawimu = new StreamWriter(String.Format("{0}_rawimu.csv", path));
            // Times are measured from the first packet. With an empty list the current time is
            // used and only the header line is written.
            DateTime start = (rawimu.Count > 0 ? rawimu[0]?.GNSSTime : null) ?? DateTime.Now;

            twRawimu.WriteLine("TriggerSequence,GNSSTime,IMUtemperature,XGyroDegreeSec,YGyroDegreeSec,ZGyroDegreeSec,XAccelMeterSqrSec,YAccelMeterSqrSec,ZAccelMeterSqrSec");
            foreach (SPANNetModRAWIMUSX rawimuPacket in rawimu)
            {
                twRawimu.WriteLine(String.Format("{0},{1},{2},{3},{4},{5},{6},{7},{8}"
                                    , rawimuPacket.TriggerSequence, (rawimuPacket.GNSSTime - start).TotalMilliseconds, rawimuPacket.IMU_Status.IMUtemperature
                                    , rawimuPacket.XGyroDegreeSec, rawimuPacket.YGyroDegreeSec, rawimuPacket.ZGyroDegreeSec
                                    , rawimuPacket.XAccelMeterSqrSec, rawimuPacket.YAccelMeterSqrSec, rawimuPacket.ZAccelMeterSqrSec));
            }
            twRawimu.Close();
        }

    }
}
