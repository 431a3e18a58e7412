using System;
using FenveDor.Orientation;

namespace FenveDor
{
    /// <summary>
    /// The inertial channels of a run: raw samples, attitudes and velocities, with the sensor
    /// type, its rate and the delay applied to its clock.
    /// </summary>
    [Serializable]
    public class ImuData
    {
        public ImuData(string type, double rateHz, double delayMilliseconds)
        {
            ImuType = type;
            SampleRateHz = rateHz;
            DelayMilliseconds = delayMilliseconds;
        }

        public string ImuType { get; set; }
        public double SampleRateHz { get; set; }
        public double DelayMilliseconds { get; private set; }
        public double PitchAdjustmentDegrees { get; set; }
        public double RollAdjustmentDegrees { get; set; }

        public ImuSamples Samples { get; set; } = new ImuSamples();
        public ImuOrientations Attitudes { get; set; } = new ImuOrientations();
        public ImuVelocities Velocities { get; set; } = new ImuVelocities();

        /// <summary>
        /// Shifts the sample clock by seconds so that it lines up with the profile's clock.
        /// </summary>
        public void SyncTime(double seconds)
        {
            Samples.SyncTime(seconds);
        }
    }
}
