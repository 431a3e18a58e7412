/*
 * Decodes a 22-byte ProGPS DMI packet whose first byte is the type number. Multi-byte fields are
 * built little-endian with explicit shifts, so they do not depend on machine byte order. Each
 * filling constructor copies the bytes only when the total is exactly 22 and records that in
 * _validLength. IsValid requires both that flag and a CRC over bytes 0–19 that matches bytes
 * 20–21. Samples turns the decoded fields into seven Sample records in a fixed order.
 */
using FenveDor;
using System;
using System.Collections.Generic;
using System.Linq;

namespace Packets.DigitalNetworkModules
{
    public class ProGpsDmiExt: IProGpsDmi
    {
        /// <summary>
        /// 39 is 0x27, the same value as DnmType.ProGPS_DMI_Expanded.
        /// </summary>
        public const byte PacketNumber = 39;
        /// <summary>
        /// Each instance sizes Data from this field when it is created.
        /// </summary>
        public static int Length = 22;
        public byte[] Data { get; private set; } = new byte[Length];

        /// <summary>
        /// Set only when a constructor copied exactly Length bytes, so the parameterless
        /// constructor always leaves IsValid false.
        /// </summary>
        private bool _validLength;

        public ProGpsDmiExt() { }
        /// <summary>
        /// The type byte is placed in front of the data, so data must be 21 bytes long to fill the
        /// 22-byte Data array.
        /// </summary>
        public ProGpsDmiExt(byte type, byte[] data)
        {
            var dataList = new List<byte>();
            dataList.Add(type);
            dataList.AddRange(data);
            if (dataList.Count == Data.Length)
            {
                dataList.CopyTo(Data, 0);
                _validLength = true;
            }
        }

        public ProGpsDmiExt(byte[] buffer)
        {
            if (buffer.Length == Data.Length)
            {
                buffer.CopyTo(Data, 0);
                _validLength = true;
            }
        }

        public bool IsValid
        {
            get
            {
                // A rejected input leaves Data allocated and zero-filled rather than null, so the
                // CRC still computes and _validLength is what marks the rejection.
                var dataCrc = Crc16;
                var calc = CyclicRedundancyCheck.Calculate(Data, 0, Data.Count() - 2);
                return calc == dataCrc && _validLength;
            }
        }

        public byte PacketTypeNumber { get { return Data[0]; } }
        public byte CommunicationErrors { get { return Data[1]; } }
        /// <summary>
        /// Low byte first, then divided by 100. For example, 0x10,0x27 is 10000 and gives 100.00.
        /// </summary>
        public double Obd2Speed { get { return ((Data[2]) | (Data[3]) << 8) / 100d; } }
        public double GpsSpeed { get { return (ushort)((Data[4]) | (Data[5]) << 8) / 100d; } }
        public double OutputSpeed { get { return (ushort)((Data[6]) | (Data[7]) << 8) / 100d; } }

        public ProGpsDmiQuality GpsQuality { get { return (ProGpsDmiQuality)Data[8]; } }

        public ProGpsDmiCalibration CalibrationQuality
        {
            get
            {
                byte calibStatus = Data[9];
                // Each byte is treated as a Latin-1 character. IsLetter therefore accepts ASCII
                // letters and also letters from 0xC0 to 0xFF, such as 0xFF (ÿ), and that is how
                // the 0xFF test below can be reached. Any non-letter byte gives Undefined.
                if (Char.IsLetter((char)calibStatus))
                {
                    switch (calibStatus)
                    {
                        case (byte)ProGpsDmiCalibration.Calibrated:
                        case (byte)ProGpsDmiCalibration.Uncalibrated:
                        case (byte)ProGpsDmiCalibration.Timeout:
                            return (ProGpsDmiCalibration)calibStatus;

                        default:
                            // Among the remaining letters, uppercase counts as Calibrated and
                            // lowercase as Uncalibrated.
                            if (calibStatus == 0xFF)
                                return ProGpsDmiCalibration.Timeout;
                            else if (Char.IsUpper((char)calibStatus))
                                return ProGpsDmiCalibration.Calibrated;
                            // Reached only by lowercase letters that none of the earlier tests
                            // matched.
                            return ProGpsDmiCalibration.Uncalibrated;
                    }
                }
                return ProGpsDmiCalibration.Undefined;
            }
        }

        public bool IsOBD2HighResolution 
        {
            get 
            {
                byte obd2Status = Data[9];
                // Reads the same byte 9 as CalibrationQuality but without the letter test. The
                // three named calibration codes give false; any other byte gives true only if it
                // is an uppercase character, so digits and lowercase letters give false.
                switch (obd2Status)
                {
                    case (byte)ProGpsDmiCalibration.Calibrated:
                    case (byte)ProGpsDmiCalibration.Uncalibrated:
                    case (byte)ProGpsDmiCalibration.Timeout:
                        return false;

                    default:
                       return Char.IsUpper((char)obd2Status);
                }
            }
        }

        public byte OBD2State { get { return Data[9]; } }

        /// <summary>
        /// Reads a signed value scaled by 10000. For example, 0x10,0x27 gives 1.0 and 0xF0,0xD8
        /// (-10000) gives -1.0.
        /// </summary>
        public double CalibrationScale { get { return ((short)((Data[10]) | (Data[11]) << 8) / 10000d); } }
        public float QuadEdgesMillimeters { get { return (ushort)((Data[12]) | (Data[13]) << 8) / 1000.0f; } }

        /// <summary>
        /// Bytes 16–17 form the low word and bytes 14–15 the high word. For example, bytes 14–17 =
        /// 01 00 02 00 give 0x00010002 = 65538.
        /// </summary>
        public uint Trigger { get { return Data[16] | (uint)(Data[17] << 8) | (uint)(Data[14] << 16) | (uint)(Data[15] << 24); } }
        public ushort Sequence { get { return (ushort)((Data[18]) | (Data[19]) << 8); } }

        public ushort Crc16 { get { return (ushort)((Data[20]) | (Data[21]) << 8); } }

        public Sample[] Samples
        {
            get
            {
                // The order is fixed: output, OBD2 and GPS speeds, then a four-byte status value,
                // then calibration scale, quad-edge length and trigger. The status value holds GPS
                // quality, calibration state, the OBD2 flag as 1 or 0, and a zero pad byte.
                Sample[] samples = new Sample[7];
                samples[0] = new Sample(DefaultSamples.ProGpsDmi.Output_Speed_Kph, OutputSpeed);
                samples[1] = new Sample(DefaultSamples.ProGpsDmi.OBDII_Speed_Kph, Obd2Speed);
                samples[2] = new Sample(DefaultSamples.ProGpsDmi.GPS_Speed_Kph, GpsSpeed);
                samples[3] = new Sample(DefaultSamples.ProGpsDmi.GPS_Quality_Calibration_State, new byte[] { (byte)GpsQuality, (byte)CalibrationQuality, IsOBD2HighResolution ? (byte)1 : (byte)0, 0 });
                samples[4] = new Sample(DefaultSamples.ProGpsDmi.Calibration_Scale, CalibrationScale);
                samples[5] = new Sample(DefaultSamples.ProGpsDmi.QuadEdgeMillimeters, QuadEdgesMillimeters);
                samples[6] = new Sample(DefaultSamples.ProGpsDmi.Trigger, Trigger);
                return samples;
            }
        }
    }
}
