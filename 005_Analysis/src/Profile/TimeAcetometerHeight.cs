/*
 * Holds one sample of time, acceleration, height, speed, temperature and trigger flag. Only
 * acceleration and height can change after construction, which lets the buffer subtract their
 * averages in place.
 */
using System;
using FenveDor.Orientation;

namespace Analysis.Profile
{
    public class TimeAcetometerHeight
    {
        public double TimeSeconds { get; private set; }
        public double AccelerationMetersPerSecondSq { get; set; }
        public double HeightMeters { get; set; }
        public float VelocityMetersPerSecond { get; private set; }
        public float TemperatureCelsius { get; private set; }
        /// <summary>
        /// True for samples whose buffer index was recorded as a trigger.
        /// </summary>
        public bool Trigger { get; private set; }

        public TimeAcetometerHeight(double t, double a, double h, float v, float temp, bool trigger, double imuDelay = 0)
        {
            this.TimeSeconds = t;
            this.AccelerationMetersPerSecondSq = a;
            this.HeightMeters = h;
            this.VelocityMetersPerSecond = v;
            this.TemperatureCelsius = temp;
            this.Trigger = trigger;
        }

        private double DegToRad(double deg)
        {
            return (deg * Math.PI) / 180.0d;
        }

    }
}
