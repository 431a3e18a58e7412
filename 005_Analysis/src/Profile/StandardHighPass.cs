/*
 * Turns timed acceleration and height samples into a road profile in inches, and keeps cubic
 * splines of profile, acceleration in g, filtered height, speed in mph and temperature in
 * Fahrenheit so that any time can be queried. The constructor does all the work. Each sample
 * passes through an integrating filter for acceleration and a filter for height, both built from
 * the same step and cutoff. The summed profile then runs through two backward high-pass stages.
 * GetValues and the speed properties only read the splines built at the end of the constructor.
 */
using System;
using Analysis.Interpolation;
using FenveDor.Orientation;

using UnitsLib;

namespace Analysis.Profile
{
    public class StandardHighPass : IProfileAlgorithm
    {
        private CubicSpline _profile;
        private CubicSplineFloat _accelerometer;
        private CubicSplineFloat _height;
        private CubicSplineFloat _velocity;
        private CubicSplineFloat _temperature;

        public double[] XSeconds => _profile.X;
        public double CutOffWavelengthFeet { get; private set; }

        /// <summary>
        /// Speed in mph of the first and last sample, read from the spline's stored Y values, or 0
        /// when no velocity spline exists.
        /// </summary>
        public double SpeedFirst => _velocity?.Y[0] ?? 0;
        public double SpeedLast => _velocity?.Y[_velocity.Y.Length - 1] ?? 0;

        /// <summary>
        /// Needs at least two samples, because the step Δt is taken from the first pair and used
        /// for every sample. cutoffHz defaults to 0.0422 and goes to both per-sample filters and
        /// both reverse passes.
        /// </summary>
        public StandardHighPass(TimeAcetometerHeight[] tal, double cutoffHz = 0.0422)
        {
            int count = tal.Length;
            double[] ts = new double[count];
            double[] ps = new double[count];
            float[] aS = new float[count];
            float[] hS = new float[count];
            float[] vS = new float[count];
            float[] tS = new float[count];

            double Δt = tal[1].TimeSeconds - tal[0].TimeSeconds;
            AccelerometerFiltered accHPF = new AccelerometerFiltered(Δt, cutoffHz);
            HeightFiltered hgtHPF = new HeightFiltered(Δt, cutoffHz);

            for (int i = 0; i < count; ++i)
            {
                ts[i] = tal[i].TimeSeconds;

                double a = accHPF.Integration(Δt, tal[i].AccelerationMetersPerSecondSq, -1d);
                double h = hgtHPF.Filtered(tal[i].HeightMeters, -1d);
                // Profile is the integrated acceleration plus the filtered height, converted from
                // meters to inches.
                ps[i] = (a + h) * UnitsLib.Conversions.METERS_TO_INCHES;

                aS[i] = (float)(tal[i].AccelerationMetersPerSecondSq * UnitsLib.Conversions.METERS_PER_SECOND_SQ_TO_G);
                // Height is stored as the filtered value in meters, not the raw reading.
                hS[i] = (float)h;
                vS[i] = (float)(tal[i].VelocityMetersPerSecond * UnitsLib.Conversions.METERS_PER_SEC_TO_MPH);
                tS[i] = (float)UnitsLib.UnitConverter.Convert(tal[i].TemperatureCelsius, TemperatureUnits.Celsius, TemperatureUnits.Fahrenheit);
            }
            // Pass 2 :
            Butterworth.Reverse(Pass.High, Stage.Second, Δt, cutoffHz, ref ps);
            // Pass 1 :
            Butterworth.Reverse(Pass.High, Stage.First, Δt, cutoffHz, ref ps);

            // All five splines share the sample times ts, so they span the same time range; the
            // profile spline is built from values that have already passed through both reverse
            // stages.
            _profile = new CubicSpline(ts, ps, false);
            _accelerometer = new CubicSplineFloat(ts, aS, false);
            _height = new CubicSplineFloat(ts, hS, false);
            _velocity = new CubicSplineFloat(ts, vS, false);
            _temperature = new CubicSplineFloat(ts, tS, false);
        }

        public void GetValues(double seconds, out double p, out double a, out double h, out double v, out float t)
        {
            p = _profile?.Interpolate(seconds) ?? 0;
            a = _accelerometer?.Interpolate(seconds) ?? 0;
            h = _height?.Interpolate(seconds) ?? 0;
            v = _velocity?.Interpolate(seconds) ?? 0;
            t = _temperature?.Interpolate(seconds) ?? 0;
        }
    }
}
