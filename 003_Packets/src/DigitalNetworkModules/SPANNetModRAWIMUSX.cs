/*
 * Decodes a 50-byte raw IMU packet carrying GNSS time, an IMU status word, three accelerations and
 * three angular rates as signed 32-bit counts, plus sequence counters and a CRC. The constructor
 * copies the bytes, then picks gyroscope and acceleration scale factors from the IMU type in byte
 * 3, and finally checks the CRC and type. The rate and acceleration getters multiply the raw
 * counts by those stored factors on each read. The nested status class splits the word at offset
 * 14 into flags and converts the temperature word at 16.
 */
namespace Packets.DigitalNetworkModules
{
    using System;
    using UnitsLib;

    public class SPANNetModRAWIMUSX
    {
        public enum eIMU_Type : byte
        {
            UNKNOWN = 0,
            HG1700_AG11 = 1,
            HG1700_AG17 = 4,
            HG1900_CA29 = 5,
            LN200 = 8,
            HG1700_AG58 = 11,
            HG1700_AG62 = 12,
            IMAR_FSAS = 13,
            KVH_COTS = 16,
            HG1930_AA99 = 20,
            ISA100C = 26,
            HG1900_CA50 = 27,
            HG1930_CA50 = 28,
            ADIS16488 = 31,
            STIM300 = 32,
            KVH_1750 = 33,
            EPSON_G320 = 41,
            LITEF_MICROIMU = 52,
            STIM300D = 56,
            HG4930_AN01 = 58,
            EPSON_G370 = 61,
            EPSON_G320_200HZ = 62,
            HG4930_AN04 = 68,
            HG4930_AN04_400HZ = 69,
        }

        public class G320NIMUStatus
        {
            /// <summary>
            /// Bit flags taken from the word at offset 14.
            /// </summary>
            private ushort _n14;
            /// <summary>
            /// Signed temperature count taken from offset 16.
            /// </summary>
            private short _n57;

            public G320NIMUStatus(ushort n14, short n57)
            {
                _n14 = n14;
                _n57 = n57;
            }

            public bool ErrorAll { get { return (_n14 & (1 << 0)) != 0; } }
            public bool RunTimeDiagnostics { get { return (_n14 & (1 << 1)) != 0; } }

            public bool RangeOver { get { return (_n14 & (1 << 8)) != 0; } }
            public bool AccelZNewData { get { return (_n14 & (1 << 9)) != 0; } }
            public bool AccelYNewData { get { return (_n14 & (1 << 10)) != 0; } }
            public bool AccelXNewData { get { return (_n14 & (1 << 11)) != 0; } }
            public bool GyroZNewData { get { return (_n14 & (1 << 12)) != 0; } }
            public bool GyroYNewData { get { return (_n14 & (1 << 13)) != 0; } }
            public bool GyroXNewData { get { return (_n14 & (1 << 14)) != 0; } }
            /// <summary>
            /// Tests the mask 0x1F40, which is non-zero when bit 6 or any of bits 8 to 12 is set.
            /// </summary>
            public bool TemperatureNewData { get { return (_n14 & 0x1F40) != 0; } }

            /// <summary>
            /// Count 2634 maps to 25.0, and each count above it lowers the result by 0.0037918.
            /// </summary>
            public double IMUtemperature { get { return -0.0037918 * (_n57 - 2634) + 25.0; } }
        }

        public static readonly int Length = 50;
        public byte[] Buffer { get; private set; }

        public const byte PacketNumber = 43;
        private const double DataRate = 125;
        private const double ONE_G = 9.80665;

        /// <summary>
        /// These defaults last only when the constructor gets a buffer of the wrong length; a
        /// buffer of the right length replaces them through RawIMUScaleFactors.
        /// </summary>
        private double _gyroscopeScaleFactor = 9.765625e-10;
        private double _accelerationScaleFactor = 2.992752075195313e-08;

        public SPANNetModRAWIMUSX()
        {
            Buffer = new byte[Length];
        }

        public SPANNetModRAWIMUSX(byte[] buffer)
        {
            Buffer = new byte[Length];

            if (buffer.Length == Length)
            {
                buffer.CopyTo(Buffer, 0);
                // This call must run after the copy because IMU_Type reads Buffer. It runs before
                // the CRC check, so the factors come from byte 3 even when the packet turns out to
                // be invalid.
                RawIMUScaleFactors(IMU_Type, out _gyroscopeScaleFactor, out _accelerationScaleFactor);
                
                ushort crc = CyclicRedundancyCheck.Calculate(buffer, 0, buffer.Length - 2);
                IsValid = crc == CRC && PacketType == PacketNumber;
            }
        }


        private void RawIMUScaleFactors(eIMU_Type type, out double GyroscopeScaleFactor, out double AccelerationScaleFactor)
        {
            // Types with no case below, such as UNKNOWN, STIM300 or HG4930_AN04_400HZ, keep a
            // factor of 1, so the getters return raw counts.
            GyroscopeScaleFactor = 1d;
            AccelerationScaleFactor = 1d;
            switch (type)
            {
                case eIMU_Type.HG1930_AA99:
                case eIMU_Type.HG1900_CA29:
                case eIMU_Type.HG1900_CA50:
                case eIMU_Type.HG1930_CA50:
                case eIMU_Type.HG1700_AG58:
                    GyroscopeScaleFactor = 2e-33;
                    AccelerationScaleFactor = 2e-27; 
                    break;
                case eIMU_Type.HG1700_AG62:
                    GyroscopeScaleFactor = 2e-33;
                    AccelerationScaleFactor = 2e-26; 
                    break;
                case eIMU_Type.IMAR_FSAS:
                    GyroscopeScaleFactor = 2e-09;
                    AccelerationScaleFactor = 1.0000000000000001e-16; 
                    break;
                case eIMU_Type.LN200:
                    GyroscopeScaleFactor = 2e-19;
                    AccelerationScaleFactor = 2e-14; 
                    break;
                case eIMU_Type.ISA100C:
                case eIMU_Type.LITEF_MICROIMU:
                    GyroscopeScaleFactor = 1e-9;
                    AccelerationScaleFactor = 2e-08; 
                    break;
                case eIMU_Type.EPSON_G320:
                    // For example, a gyro count of 8192 times 1.220703125e-07 gives 0.001.
                    GyroscopeScaleFactor = 1.220703125e-07;
                    AccelerationScaleFactor = 2.992752075195313e-08;
                    break;
                case eIMU_Type.EPSON_G370:
                    GyroscopeScaleFactor = 1.1559677124023437e-09;
                    AccelerationScaleFactor = 2.992752075195313e-10;
                    break;
                case eIMU_Type.EPSON_G320_200HZ:
                    GyroscopeScaleFactor = 6.103515625e-10;
                    AccelerationScaleFactor = 2.992752075195313e-10;
                    break;
                case eIMU_Type.HG4930_AN01:
                case eIMU_Type.HG4930_AN04:
                    GyroscopeScaleFactor = 2e-33;
                    AccelerationScaleFactor = 2e-29;
                    break;
            }
        }

        public bool IsValid { get; private set; }

        public byte PacketType { get { return Buffer[0]; } }

        public byte Event { get { return Buffer[1]; } }

        public byte IMU_Info { get { return Buffer[2]; } }
        public eIMU_Type IMU_Type { get { return (eIMU_Type)Buffer[3]; } }

        public DateTime GNSSTime 
        { 
            get 
            { 
                // Unlike the INSPVAS packet, the week here is a 16-bit word at offset 4, followed
                // by the seconds as a double at offset 6.
                ushort gnssWeek = BitConverter.ToUInt16(Buffer, 4);
                double gnssSeconds = BitConverter.ToDouble(Buffer, 6);
                return GNSS.GpsTimeToUTC((int)gnssWeek, gnssSeconds); 
            }
        }

        public G320NIMUStatus IMU_Status { get { return new G320NIMUStatus(BitConverter.ToUInt16(Buffer, 14), BitConverter.ToInt16(Buffer, 16)); } }

        /// <summary>
        /// The offsets run Z, Y, X, each holding a signed 32-bit count.
        /// </summary>
        public double ZAccelMeterSqrSec { get { return BitConverter.ToInt32(Buffer, 18) * _accelerationScaleFactor; } }
        public double YAccelMeterSqrSec { get { return BitConverter.ToInt32(Buffer, 22) * _accelerationScaleFactor; } }
        public double XAccelMeterSqrSec { get { return BitConverter.ToInt32(Buffer, 26) * _accelerationScaleFactor; } }

        public double ZGyroDegreeSec { get { return BitConverter.ToInt32(Buffer, 30) * _gyroscopeScaleFactor; } }
        public double YGyroDegreeSec { get { return BitConverter.ToInt32(Buffer, 34) * _gyroscopeScaleFactor; } }
        public double XGyroDegreeSec { get { return BitConverter.ToInt32(Buffer, 38) * _gyroscopeScaleFactor; } }

        public uint TriggerSequence { get { return BitConverter.ToUInt32(Buffer, 42); } }
        public ushort DataSequence { get { return BitConverter.ToUInt16(Buffer, 46); } }

        public ushort CRC { get { return BitConverter.ToUInt16(Buffer, 48); } }
    }
}
