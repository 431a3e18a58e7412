/*
 * Holds raw, unscaled IMU readings in a 32-byte record and decodes each field on demand. A 24-byte
 * record is placed at offset 2, so its missing flags, speed and trigger sequence read as zero. Any
 * other length leaves every field zero. The checksum sums the same fields that
 * IsmTimeDomainImu2_G365PDF0 sums.
 */
namespace Packets.DigitalNetworkModules
{
    /// <summary>
    /// A 32-byte record holds two flag bytes, twenty-two bytes of readings plus count, the
    /// checksum, speed and trigger sequence. All fields but the trigger sequence are big-endian.
    /// </summary>
    public class IsmTimeDomainImuFile
    {
        private static readonly int LengthExt = 32;
        private static readonly int LengthStd = 24;

        private byte[] _buffer = new byte[LengthExt];

        public IsmTimeDomainImuFile(byte[] b)
        {
            if (b.Length == LengthExt)
            {
                b.CopyTo(_buffer, 0);
            }

            if (b.Length == LengthStd)
            {
                // Input bytes 0..23 land at 2..25, covering temperature through checksum. The flag
                // bytes stay zero and add nothing to the sum.
                System.Array.Copy(b, 0, _buffer, 2, b.Length);
            }
        }

        public bool ChecksumValid
        {
            get
            {
                ushort sum = 0;
                // The words at bytes 0..22 cover flags, temperature, nine readings and count. The
                // ushort total wraps modulo 65536, so 0xFFFF + 0x0002 gives 0x0001.
                for (var i = 0; i < 24; i += 2)
                {
                    sum += System.BitConverter.ToUInt16(new byte[] { _buffer[i + 1], _buffer[i] }, 0);
                }
                return sum == Checksum;
            }
        }

        /// <summary>
        /// Built from bytes 0 and 1 in that order. For a 24-byte record both are zero, so every
        /// flag reads false.
        /// </summary>
        public EpsonFlag Flag { get { return new EpsonFlag(new byte[] { _buffer[0], _buffer[1] }); } }
        public ushort Temperature { get { return System.BitConverter.ToUInt16(new byte[] { _buffer[3], _buffer[2] }, 0); } }
        public short GyroX { get { return System.BitConverter.ToInt16(new byte[] { _buffer[5], _buffer[4] }, 0); } }
        public short GyroY { get { return System.BitConverter.ToInt16(new byte[] { _buffer[7], _buffer[6] }, 0); } }
        public short GyroZ { get { return System.BitConverter.ToInt16(new byte[] { _buffer[9], _buffer[8] }, 0); } }
        public short AcclX { get { return System.BitConverter.ToInt16(new byte[] { _buffer[11], _buffer[10] }, 0); } }
        public short AcclY { get { return System.BitConverter.ToInt16(new byte[] { _buffer[13], _buffer[12] }, 0); } }
        public short AcclZ { get { return System.BitConverter.ToInt16(new byte[] { _buffer[15], _buffer[14] }, 0); } }
        public short Roll { get { return System.BitConverter.ToInt16(new byte[] { _buffer[17], _buffer[16] }, 0); } }
        public short Pitch { get { return System.BitConverter.ToInt16(new byte[] { _buffer[19], _buffer[18] }, 0); } }
        public short Yaw { get { return System.BitConverter.ToInt16(new byte[] { _buffer[21], _buffer[20] }, 0); } }
        public ushort Count { get { return System.BitConverter.ToUInt16(new byte[] { _buffer[23], _buffer[22] }, 0); } }
        public ushort Checksum { get { return System.BitConverter.ToUInt16(new byte[] { _buffer[25], _buffer[24] }, 0); } }
        /// <summary>
        /// Returns the raw word. IsmTimeDomainImu2_G365PDF0 divides the same word by a speed scale.
        /// </summary>
        public ushort SpeedMph { get { return System.BitConverter.ToUInt16(new byte[] { _buffer[27], _buffer[26] }, 0); } }

        /// <summary>
        /// The high word comes first and each word is little-endian, so bytes 28..31 of 01 00 02 00
        /// give 0x00010002.
        /// </summary>
        public uint TriggerSequence
        { get { return System.BitConverter.ToUInt32(new byte[] { _buffer[30], _buffer[31], _buffer[28], _buffer[29] }, 0); } }
    }
}
