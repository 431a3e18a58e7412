/*
 * Builds the same profile and companion splines as the fixed high-pass version, but with a cutoff
 * that follows vehicle speed. The constructor picks the HS or LW adaptive setting from the peak
 * speed, optionally overrides its cutoff wavelength, records that wavelength in feet, and then
 * derives a cutoff frequency for every sample from that sample's speed. Those per-sample cutoffs
 * are given to the acceleration and height filters and to both backward high-pass stages. Splines
 * are built last, for querying through GetValues.
 */
using System;
using System.Linq;

using Analysis.Interpolation;
using FenveDor.Orientation;
using UnitsLib;

namespace Analysis.Profile
{
    public class StandardHighPassAdaptive : IProfileAlgorithm
    {
        private CubicSpline _profile;
        private CubicSplineFloat _accelerometer;
        private CubicSplineFloat _height;
        private CubicSplineFloat _velocity;
        private CubicSplineFloat _temperature;

        public double[] XSeconds => _profile.X;
        public double CutOffWavelengthFeet { get; private set; }
        public double SpeedFirst => _velocity?.Y[0] ?? 0;
        public double SpeedLast => _velocity?.Y[_velocity.Y.Length - 1] ?? 0;

        public StandardHighPassAdaptive(TimeAcetometerHeight[] tal, double lambdaC)
        {
            int count = tal.Length;
            double[] ts = new double[count];
            double[] ps = new double[count];
            float[] aS = new float[count];
            float[] hS = new float[count];
            float[] vS = new float[count];
            float[] tS = new float[count];
            double[] fCs = new double[count];

            double Δt = tal[1].TimeSeconds - tal[0].TimeSeconds;
            // Both filters are constructed with a fixed step and cutoff rather than Δt, and each
            // per-sample call also receives that sample's own cutoff from fCs.
            AccelerometerFiltered accHPF = new AccelerometerFiltered(0.000333333, 0.0422);
            HeightFiltered hgtHPF = new HeightFiltered(0.000333333, 0.0422);
            // The peak speed over all samples, converted to mph, selects HS when it is above 20
            // mph and LW otherwise; for example, a run peaking at 25 mph uses HS.
            AdaptiveHighPass ahp = (tal.Select(i => i.VelocityMetersPerSecond).Max() * UnitsLib.Conversions.METERS_PER_SEC_TO_MPH) > 20 ? AdaptiveHighPass.HS : AdaptiveHighPass.LW;
            // A non-positive lambdaC keeps the selected setting's own wavelength, while a positive
            // one replaces it, in meters.
            if (lambdaC > 0)
            {
                ahp.CutOffWavelengthM = lambdaC;
            }
            // Records the wavelength in effect, in feet.
            CutOffWavelengthFeet = ahp.CutOffWavelengthM * UnitsLib.Conversions.METERS_TO_FEET;

            for (int i = 0; i < count; ++i)
            {
                double spdMps = (double)tal[i].VelocityMetersPerSecond;
                // Cutoff is derived from each sample's speed in m/s, so speed changes along the
                // run shift the filter.
                fCs[i] = ahp.CutOffFrequencyHz(spdMps);

                ts[i] = tal[i].TimeSeconds;
                double a = accHPF.Integration(Δt, tal[i].AccelerationMetersPerSecondSq, fCs[i]);
                double h = hgtHPF.Filtered(tal[i].HeightMeters, fCs[i]);
                // Profile is converted to inches here, as in the fixed high-pass version.
                ps[i] = (a + h) * UnitsLib.Conversions.METERS_TO_INCHES;

                aS[i] = (float)(tal[i].AccelerationMetersPerSecondSq * UnitsLib.Conversions.METERS_PER_SECOND_SQ_TO_G);
                hS[i] = (float)h;
                vS[i] = (float)(tal[i].VelocityMetersPerSecond * UnitsLib.Conversions.METERS_PER_SEC_TO_MPH);
                tS[i] = (float)UnitsLib.UnitConverter.Convert(tal[i].TemperatureCelsius, TemperatureUnits.Celsius, TemperatureUnits.Fahrenheit);
            }
            // Pass 2 :
            Butterworth.Reverse(Pass.High, Stage.Second, fCs, ref ps);
            // Pass 1 :
            Butterworth.Reverse(Pass.High, Stage.First, fCs, ref ps);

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
