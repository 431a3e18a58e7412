/*
 * Decodes a 38-byte IMU packet: byte 0 is the packet type, byte 1 holds events, and bytes 2..29
 * hold flags, temperature, gyro, acceleration, angles, count, checksum and speed as big-endian
 * words. Bytes 30..33 hold the trigger sequence, 34..35 a data sequence and 36..37 the CRC. The
 * constructor copies the bytes and calculates the CRC once, and each property decodes from that
 * copy on every call. FileBuffer passes on bytes 2..33 in the 32-byte layout that
 * IsmTimeDomainImuFile reads.
 */
using System;

namespace Packets.DigitalNetworkModules
{
    public class IsmTimeDomainImu2_G365PDF0 : IIsmTimeDomainImu
    {
        public static readonly int Length = 38;
        public static readonly byte PacketType = 0x28;

        #region Scalings
        public static readonly double TEMP_SF = -0.0037918;
        public static readonly double ACCL_SF = 0.0004;
        public static readonly double GYRO_SF = 0.0151515151515152;
        public static readonly double RAD_SF = 0.00012207;
        public static readonly double DEG_SF = 0.00699411;
        #endregion Scalings

        private byte[] _buffer = new byte[Length];
        /// <summary>
        /// Stays 0xffff when the input length is wrong. The buffer then stays zero, so IsCrcValid
        /// fails on the type byte.
        /// </summary>
        private UInt16 _crc = 0xffff;


        public IsmTimeDomainImu2_G365PDF0(byte[] b)
        {
            if (b.Length == _buffer.Length)
            {
                b.CopyTo(_buffer, 0);
                _crc = CyclicRedundancyCheck.Calculate(_buffer, 0, _buffer.Length - 2);
            }
        }

        /// <summary>
        /// Returns 32 bytes, flags through trigger sequence.
        /// </summary>
        public byte[] FileBuffer
        { get { return new System.Collections.Generic.List<byte>(_buffer).GetRange(2, 32).ToArray(); } }

        public bool IsCrcValid { get { return _buffer[0] == PacketType && _crc == Crc16; } }
        public bool ChecksumValid
        {
            get
            {
                UInt16 sum = 0;
                // Sums twelve big-endian words from bytes 2..25, flags through count. The ushort
                // sum wraps modulo 65536 before it is compared.
                for (var i = 2; i < 26; i += 2)
                {
                    sum += BitConverter.ToUInt16(new byte[] { _buffer[i + 1], _buffer[i] }, 0);
                }
                return sum == Checksum;
            }
        }

        public Events Events
        { get { return new Events(_buffer[1]); } }
        public EpsonFlag Flag
        { get { return new EpsonFlag(new byte[] { _buffer[2], _buffer[3] }); } }
        /// <summary>
        /// Raw 0x0a4a gives 25.0. Raw 0x0a4a + 100 gives 25 - 0.37918 = 24.62082, because the scale
        /// factor is negative.
        /// </summary>
        public Double Temperature
        { get { UInt16 fw = BitConverter.ToUInt16(new byte[] { _buffer[5], _buffer[4] }, 0); return TEMP_SF * (fw - 0x0a4a) + 25.0; } }
        /// <summary>
        /// Raw 66 times GYRO_SF is about 1.0. The accelerometer properties below turn raw 2500 into
        /// 1.0 with ACCL_SF.
        /// </summary>
        public Double GyroX
        { get { return GYRO_SF * BitConverter.ToInt16(new byte[] { _buffer[7], _buffer[6] }, 0); } }
        public Double GyroY
        { get { return GYRO_SF * BitConverter.ToInt16(new byte[] { _buffer[9], _buffer[8] }, 0); } }
        public Double GyroZ
        { get { return GYRO_SF * BitConverter.ToInt16(new byte[] { _buffer[11], _buffer[10] }, 0); } }
        public Double AcclX
        { get { return ACCL_SF * BitConverter.ToInt16(new byte[] { _buffer[13], _buffer[12] }, 0); } }
        public Double AcclY
        { get { return ACCL_SF * BitConverter.ToInt16(new byte[] { _buffer[15], _buffer[14] }, 0); } }
        public Double AcclZ
        { get { return ACCL_SF * BitConverter.ToInt16(new byte[] { _buffer[17], _buffer[16] }, 0); } }
        public Double RollDeg
        { get { return DEG_SF * BitConverter.ToInt16(new byte[] { _buffer[19], _buffer[18] }, 0); } }
        public Double PitchDeg
        { get { return DEG_SF * BitConverter.ToInt16(new byte[] { _buffer[21], _buffer[20] }, 0); } }
        public Double YawDeg
        { get { return DEG_SF * BitConverter.ToInt16(new byte[] { _buffer[23], _buffer[22] }, 0); } }
        public UInt16 Count
        { get { return BitConverter.ToUInt16(new byte[] { _buffer[25], _buffer[24] }, 0); } }
        public UInt16 Checksum
        { get { return BitConverter.ToUInt16(new byte[] { _buffer[27], _buffer[26] }, 0); } }
        public Double SpeedMph
        { get { return BitConverter.ToUInt16(new byte[] { _buffer[29], _buffer[28] }, 0) / Scale.SPEED_MPH_SCALE; } }

        /// <summary>
        /// The word at bytes 30..31 is the high half and each word is little-endian, so bytes 01 00
        /// 02 00 give 0x00010002.
        /// </summary>
        public UInt32 TriggerSequence
        { get { return BitConverter.ToUInt32(new byte[] { _buffer[32], _buffer[33], _buffer[30], _buffer[31] }, 0); } }
        /// <summary>
        /// These two fields are read in the machine's byte order, which is low byte first on
        /// little-endian hardware, unlike the fields above.
        /// </summary>
        public UInt16 DataSequence
        { get { return BitConverter.ToUInt16(_buffer, 34); } }
        public UInt16 Crc16
        { get { return BitConverter.ToUInt16(_buffer, 36); } }
    }
}
