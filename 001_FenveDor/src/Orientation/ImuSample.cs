/*
 * Holds one IMU reading of gyro and accelerometer triples, temperature, speed, flag and trigger
 * sequence. The values are either passed in directly or decoded from a 24- or 32-byte packet using
 * scale factors from an EpsonCharacteristic. Time is stored as collection seconds, and Seconds
 * reports it minus SynchronizedSeconds, an offset that ImuSamples.SyncTime sets on every sample.
 */
using System;

namespace FenveDor.Orientation
{
    [Serializable]
    public class ImuSample
    {
        /// <summary>
        /// A buffer exactly ExtendedLength long takes the extended layout in the decoding
        /// constructor; every other length is read with the standard layout.
        /// </summary>
        public static readonly int StandardLength = 24;
        public static readonly int ExtendedLength = 32;

        private double _collectionSeconds;

        public uint TriggerSequence { get; private set; }
        /// <summary>
        /// Example: a reading collected at 12.5 with SynchronizedSeconds 10 gives 2.5; before any
        /// sync the offset is 0, so Seconds equals the raw time.
        /// </summary>
        public double Seconds { get => this._collectionSeconds - SynchronizedSeconds; }
        public ushort Flag { get; private set; }
        public double Temperature { get; private set; }
        public double XGyro_DegSec { get; private set; }
        public double YGyro_DegSec { get; private set; }
        public double ZGyro_DegSec { get; private set; }
        public double XAccl_G { get; private set; }
        public double YAccl_G { get; private set; }
        public double ZAccl_G { get; private set; }
        public double SpeedMph { get; private set; }
        public double SynchronizedSeconds { get; set; }

        /// <summary>
        /// Stores the values unchanged; Temperature, SpeedMph and Flag stay 0.
        /// </summary>
        public ImuSample(double ts, uint triggerSequence, double gyroX, double gyroY, double gyroZ, double acclX, double acclY, double acclZ)
        {
            this._collectionSeconds = ts;
            this.XGyro_DegSec = gyroX;
            this.YGyro_DegSec = gyroY;
            this.ZGyro_DegSec = gyroZ;
            this.XAccl_G = acclX;
            this.YAccl_G = acclY;
            this.ZAccl_G = acclZ;
            this.Temperature = 0.0;
            this.SpeedMph = 0.0;
            this.TriggerSequence = triggerSequence;
        }

        public ImuSample(double ts, EpsonCharacteristic ec, byte[] buffer, double accelerometerScale = 1.0)
        {
            this._collectionSeconds = ts;
            // A buffer shorter than 24 bytes makes the index reads throw, because the standard
            // layout reads up to byte 23.
            if (buffer.Length == ImuSample.ExtendedLength)
            {
                // 0&1 - Flag
                // 2&3 - Temperature
                // 4&5 - Gyro_X
                // 6&7 - Gyro_Y
                // 8&9 - Gyro_Z
                // 10&11 - Acceleration_X
                // 12&13 - Acceleration_Y
                // 14&15 - Acceleration_Z
                //  16-25 unknown
                // 26&27 - Velocity
                //  28-31 - Trigger Sequence

                this.Flag = BitConverter.ToUInt16(new byte[] { buffer[1], buffer[0] }, 0);
                // Each word is built with its two bytes swapped before BitConverter, so on a
                // little-endian machine bytes 0x01,0x02 read as 0x0102, which is 258. A raw
                // temperature of 2634 always gives 25, whatever the scale factor.
                this.Temperature = ec.Temperature_SF_DegC * (BitConverter.ToInt16(new byte[] { buffer[3], buffer[2] }, 0) - 2634) + 25;

                // Each raw gyro word is multiplied by GyroSF_DegPerSec before the triple is passed
                // through Axis.Convert with D as both conversions.
                Axis.Convert(AxisConversion.D, AxisConversion.D, ec.GyroSF_DegPerSec * BitConverter.ToInt16(new byte[] { buffer[5], buffer[4] }, 0), ec.GyroSF_DegPerSec * BitConverter.ToInt16(new byte[] { buffer[7], buffer[6] }, 0), ec.GyroSF_DegPerSec * BitConverter.ToInt16(new byte[] { buffer[9], buffer[8] }, 0), out double gX, out double gY, out double gZ);

                this.XGyro_DegSec = gX;
                this.YGyro_DegSec = gY;
                this.ZGyro_DegSec = gZ;

                Axis.Convert(AxisConversion.D, AxisConversion.D, ec.AccelerometerSF_mG * BitConverter.ToInt16(new byte[] { buffer[11], buffer[10] }, 0), ec.AccelerometerSF_mG * BitConverter.ToInt16(new byte[] { buffer[13], buffer[12] }, 0), ec.AccelerometerSF_mG * BitConverter.ToInt16(new byte[] { buffer[15], buffer[14] }, 0), out double aX, out double aY, out double aZ);

                // Only this layout applies accelerometerScale; the standard branch stores the
                // converted values unscaled.
                this.XAccl_G = aX * accelerometerScale;
                this.YAccl_G = aY * accelerometerScale;
                this.ZAccl_G = aZ * accelerometerScale;

                // The speed bytes are read in buffer order, not swapped; a raw 32768 divided by
                // 655.36 gives 50.0.
                this.SpeedMph = BitConverter.ToUInt16(new byte[] { buffer[26], buffer[27] }, 0) / 655.36;

                // The word at bytes 28 and 29 becomes the high half: bytes 01 00 05 00 at 28 to 31
                // give 1 × 65536 + 5 = 65541.
                this.TriggerSequence = BitConverter.ToUInt32(new byte[] { buffer[30], buffer[31], buffer[28], buffer[29] }, 0);
            }
            else
            {
                // The standard layout has no flag, so Flag stays 0. Temperature, gyro and
                // accelerometer sit two bytes earlier than in the extended layout, speed is at 18
                // and 19, and the trigger is at 20 to 23 with the same word order.
                this.Temperature = ec.Temperature_SF_DegC * (BitConverter.ToInt16(new byte[] { buffer[1], buffer[0] }, 0) - 2634) + 25;

                Axis.Convert(AxisConversion.D, AxisConversion.D, ec.GyroSF_DegPerSec * BitConverter.ToInt16(new byte[] { buffer[3], buffer[2] }, 0), ec.GyroSF_DegPerSec * BitConverter.ToInt16(new byte[] { buffer[5], buffer[4] }, 0), ec.GyroSF_DegPerSec * BitConverter.ToInt16(new byte[] { buffer[7], buffer[6] }, 0), out double gX, out double gY, out double gZ);

                this.XGyro_DegSec = gX;
                this.YGyro_DegSec = gY;
                this.ZGyro_DegSec = gZ;

                Axis.Convert(AxisConversion.D, AxisConversion.D, ec.AccelerometerSF_mG * BitConverter.ToInt16(new byte[] { buffer[9], buffer[8] }, 0), ec.AccelerometerSF_mG * BitConverter.ToInt16(new byte[] { buffer[11], buffer[10] }, 0), ec.AccelerometerSF_mG * BitConverter.ToInt16(new byte[] { buffer[13], buffer[12] }, 0), out double aX, out double aY, out double aZ);

                this.XAccl_G = aX;
                this.YAccl_G = aY;
                this.ZAccl_G = aZ;

                this.SpeedMph = BitConverter.ToUInt16(new byte[] { buffer[18], buffer[19] }, 0) / 655.36;

                this.TriggerSequence = BitConverter.ToUInt32(new byte[] { buffer[22], buffer[23], buffer[20], buffer[21] }, 0);
            }
        }

        /// <summary>
        /// Euclidean length of the accelerometer triple; (0.6, 0.8, 0) gives 1.0.
        /// </summary>
        public double AccelerometerMagnitude { get => Math.Sqrt(this.XAccl_G * this.XAccl_G + this.YAccl_G * this.YAccl_G + this.ZAccl_G * this.ZAccl_G); }
    }
}
