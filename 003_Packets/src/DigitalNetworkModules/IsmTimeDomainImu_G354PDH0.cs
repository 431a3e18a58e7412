/*
 * Decodes a 30-byte IMU packet whose sensor words are stored high byte first. Each getter swaps
 * the two bytes before BitConverter reads them, which decodes correctly on a little-endian
 * machine. The constructor copies the input and computes a CRC over bytes 0–27. IsCrcValid
 * compares that CRC with the little-endian CRC in bytes 28–29 and also requires type byte 0x18.
 * ChecksumValid is a separate check: it adds the eight words in bytes 2–17 and compares the sum
 * with bytes 18–19.
 */
using System;
using System.Collections.Generic;
using System.Linq;

namespace Packets.DigitalNetworkModules
{
    public class IsmTimeDomainImu_G354PDH0 : IIsmTimeDomainImu
    {
        public static readonly int Length = 30;
        public static readonly byte PacketType = 0x18;
        /// <summary>
        /// Allocated up front, so a rejected input leaves an all-zero buffer and the getters still
        /// return values instead of throwing.
        /// </summary>
        private byte[] _buffer = new byte[Length];
        /// <summary>
        /// Stays at 0xFFFF when the length check fails. IsCrcValid is then false anyway, because
        /// byte 0 is 0 rather than 0x18.
        /// </summary>
        private ushort _crc = 0xFFFF;

        public static readonly double TEMP_SF = -0.0037918;
        public static readonly double ACCL_SF = 0.0002;
        public static readonly double GYRO_SF = 0.016;
        
        public IsmTimeDomainImu_G354PDH0(byte[] b)
        {
            //1 byte block type
            //1 byte events
            //2 bytes temperature
            //6 regular words
            //1 2-byte word for count
            //1 2-byte word for checksum
            //1 2-byte word for speed
            //4 byte Trigger
            //1 word for data sequence number
            //1 word for CRC

            if (b.Length == _buffer.Length)
            {
                // Copies the input, so later changes to the caller's array do not affect this
                // packet.
                b.CopyTo(_buffer, 0);
                _crc = CyclicRedundancyCheck.Calculate(_buffer, 0, _buffer.Length - 2);    
            }
        }

        /// <summary>
        /// GetRange(2, 24) keeps bytes 2–25, which are the sensor words, count, checksum, speed and
        /// trigger. It drops the type byte, the event byte, the data sequence and the CRC.
        /// </summary>
        public byte[] FileBuffer { get { return new List<byte>(_buffer).GetRange(2, _buffer.Length - 6).ToArray(); } }
        /// <summary>
        /// Both the type byte and the CRC must match. This check does not look at the word
        /// checksum.
        /// </summary>
        public bool IsCrcValid { get { return _buffer[0] == PacketType && _crc == Crc16; } }
        public bool ChecksumValid { get 
            { 
                // Adding ushort values produces an int, and the final cast keeps only the low 16
                // bits, so the sum wraps modulo 65536. For example, 0xFFFF + 0x0002 gives 0x0001.
                // Count (bytes 16–17) is part of the sum, and the checksum word itself is not.
                ushort checkValue =     (ushort)(BitConverter.ToUInt16(new byte[]{_buffer[3], _buffer[2]},0)   +
                                                BitConverter.ToUInt16(new byte[]{_buffer[5], _buffer[4]},0)   +
                                                BitConverter.ToUInt16(new byte[]{_buffer[7], _buffer[6]},0)   +
                                                BitConverter.ToUInt16(new byte[]{_buffer[9], _buffer[8]},0)   +
                                                BitConverter.ToUInt16(new byte[]{_buffer[11],_buffer[10]},0)  +
                                                BitConverter.ToUInt16(new byte[]{_buffer[13],_buffer[12]},0)  +
                                                BitConverter.ToUInt16(new byte[]{_buffer[15],_buffer[14]},0)  +
                                                BitConverter.ToUInt16(new byte[]{_buffer[17],_buffer[16]},0));
                                                
                return checkValue == Checksum; 
            }
        }

        public Events Events { get { return new Events(_buffer[1]); } }
        /// <summary>
        /// The raw count 2634 gives exactly 25. Each count above that lowers the result by
        /// 0.0037918, so a raw 2898 gives 25 - 264 × 0.0037918 ≈ 24.0.
        /// </summary>
        public double Temperature { get { ushort rawTemp = BitConverter.ToUInt16(new byte[]{ _buffer[3], _buffer[2] }, 0); return TEMP_SF * (rawTemp - 2634) + 25; } }
        /// <summary>
        /// The word is signed, so raw bytes 0xFF,0xFF decode to -1 and give -0.016. Bytes 0x01,0x00
        /// decode to 256 and give 4.096.
        /// </summary>
        public double GyroX { get { return GYRO_SF * BitConverter.ToInt16(new byte[]{ _buffer[5], _buffer[4]}, 0); } }
        public double GyroY { get { return GYRO_SF * BitConverter.ToInt16(new byte[]{ _buffer[7], _buffer[6]}, 0); } }
        public double GyroZ { get { return GYRO_SF * BitConverter.ToInt16(new byte[]{ _buffer[9], _buffer[8]}, 0); } }
        /// <summary>
        /// A raw 5000 times 0.0002 gives 1.0; negative raw values give negative results.
        /// </summary>
        public double AcclX { get { return ACCL_SF * BitConverter.ToInt16(new byte[]{ _buffer[11], _buffer[10]}, 0); } }
        public double AcclY { get { return ACCL_SF * BitConverter.ToInt16(new byte[]{ _buffer[13], _buffer[12]}, 0); } }
        public double AcclZ { get { return ACCL_SF * BitConverter.ToInt16(new byte[]{ _buffer[15], _buffer[14]}, 0); } }
        public ushort Count { get { return BitConverter.ToUInt16(new byte[]{ _buffer[17], _buffer[16]}, 0); } }
        public ushort Checksum { get { return BitConverter.ToUInt16(new byte[]{ _buffer[19], _buffer[18]}, 0); } }
        /// <summary>
        /// Speed is unsigned and byte-swapped like the sensor words, then divided by 655.35, so
        /// 0xFF,0xFF gives 100.0.
        /// </summary>
        public double SpeedMph { get { return (BitConverter.ToUInt16(new byte[]{_buffer[21], _buffer[20] }, 0)) / Scale.SPEED_MPH_SCALE; } }
        /// <summary>
        /// Bytes 24–25 form the low word and bytes 22–23 the high word, each read in machine order.
        /// For example, bytes 22–25 = 01 00 02 00 give 0x00010002 = 65538.
        /// </summary>
        public uint TriggerSequence { get { return BitConverter.ToUInt32(new byte[]{ _buffer[24], _buffer[25], _buffer[22], _buffer[23] }, 0); } }
        /// <summary>
        /// Unlike the sensor words, the data sequence and the CRC are read without a byte swap.
        /// </summary>
        public ushort DataSequence { get { return BitConverter.ToUInt16(_buffer, 26); } }
        public ushort Crc16 { get { return BitConverter.ToUInt16(_buffer, 28); } }
    }
}
