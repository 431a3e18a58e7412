using System;

namespace FenveDor.Orientation
{
    /// <summary>
    /// One attitude reading in degrees, at a time and a trigger.
    /// </summary>
    [Serializable]
    public class ImuOrientation
    {
        /// <summary>
        /// Degrees per count of the attitude words.
        /// </summary>
        private const double DEG_SF = 0.00699411;

        public double Seconds { get; private set; }
        public uint Trigger { get; private set; }
        public double Pitch { get; private set; }
        public double Roll { get; private set; }
        public double Yaw { get; private set; }

        public ImuOrientation(double ts, uint trigger, double pitch, double roll, double yaw)
        {
            Seconds = ts;
            Trigger = trigger;
            Pitch = pitch;
            Roll = roll;
            Yaw = yaw;
        }

        /// <summary>
        /// Reads the attitude of a 32-byte sensor record (see ImuSample): roll, pitch and yaw as
        /// big-endian words at bytes 16 to 21. Shorter records hold no attitude.
        /// </summary>
        public static bool TryParse(byte[] buffer, double seconds, out ImuOrientation orientation)
        {
            orientation = null;
            if (buffer == null || buffer.Length != ImuSample.ExtendedLength)
                return false;

            double roll = DEG_SF * BitConverter.ToInt16(new byte[] { buffer[17], buffer[16] }, 0);
            double pitch = DEG_SF * BitConverter.ToInt16(new byte[] { buffer[19], buffer[18] }, 0);
            double yaw = DEG_SF * BitConverter.ToInt16(new byte[] { buffer[21], buffer[20] }, 0);
            uint trigger = BitConverter.ToUInt32(new byte[] { buffer[30], buffer[31], buffer[28], buffer[29] }, 0);
            orientation = new ImuOrientation(seconds, trigger, pitch, roll, yaw);
            return true;
        }
    }
}
