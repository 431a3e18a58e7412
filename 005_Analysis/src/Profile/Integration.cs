/*
 * Combines an acceleration stream and a laser stream into one elevation value per call through a
 * single third-order recursive filter. The constructor derives every coefficient from the sample
 * rate and FilterSeconds. Integrate gates each sample on speed and passes accepted samples to
 * Rg2Filter, which computes the output and then shifts the three-sample histories of both inputs
 * and of the output. Below the gate the filter state stays frozen and the last output is repeated.
 */
using System;

namespace Analysis.Profile
{
    /// <summary>
    /// Integrates the acceleration and laser data into elevation. <para></para>
    /// </summary>
    public class Integration : IIntegration
    {
        private double _d0;
        private double _d1;
        private double _d2;
        private double _d3;

        private double _a0;
        private double _a1;
        private double _a2;
        private double _a3;

        private double _b0;
        private double _b1;
        private double _b2;
        private double _b3;

        private double _ac1;
        private double _ac2;
        private double _ac3;

        private double _la1;
        private double _la2;
        private double _la3;

        private double _u1;
        private double _u2;
        private double _u3;

        private bool _stopAndGoInit;

        private double _elevationFiltered;

        private static readonly double THRESHOLD_STOP_AND_GO_INIT = 8.0;
        private static readonly double THRESHOLD_STOP_AND_GO = 35.2;

        // Cutoff wavelength in feet for long wave and short wave filter
        public double CutoffWavelength { get; private set; }

        private bool _rg2Warmup = true;

        private double _stopAndGoThreshold = THRESHOLD_STOP_AND_GO_INIT;

        // <param name="SampleRate">Hz e.g. 300.</param>
        // <param name="FilterSeconds">Used for calculations. Not the actual filter time.</param>
        public Integration(double SampleRate, double FilterSeconds = 63.0)
        {
            // Cutoff Wavelength in feet
            CutoffWavelength = FilterSeconds;

            #region Variable Definitions ...Don't Touch

            // Hz cutoff using G = 1 gal = 1 cm/sec2
            var f_0 = 1 / CutoffWavelength;

            var L_0 = CutoffWavelength / 100;

            var fs_0 = SampleRate; // sample rate

            var c_0 = 1 / Math.Tan(Math.PI * f_0 / fs_0);

            var K_0 = -L_0 * L_0 * 2.533025429;

            var gamma_0 = 1 / 100.0;

            #endregion Variable Definitions ...Don't

            // The denominator terms are the third-order Butterworth polynomial s³ + 2s² + 2s + 1
            // mapped by the bilinear transform with c_0 = cot(π·f_0 / fs_0). At 300 Hz with 63,
            // f_0 ≈ 0.0159 and c_0 ≈ 6016.
            _d0 = (1 + 2 * c_0 + 2 * c_0 * c_0 + c_0 * c_0 * c_0);

            // Acceleration
            _a0 = K_0 * (-100 * c_0) / _d0;
            // The acceleration taps −1, −1, 1, 1 sum to zero, and so do the laser taps 1, −3, 3,
            // −1 set below, so a constant input adds nothing to the output.
            _a1 = K_0 * (-100 * c_0) / _d0;
            _a2 = K_0 * (100 * c_0) / _d0;
            _a3 = K_0 * (100 * c_0) / _d0;

            // Laser
            _b0 = gamma_0 * (100 * c_0 * c_0 * c_0) / _d0;
            _b1 = gamma_0 * (-300 * c_0 * c_0 * c_0) / _d0;
            _b2 = gamma_0 * (300 * c_0 * c_0 * c_0) / _d0;
            _b3 = gamma_0 * (-100 * c_0 * c_0 * c_0) / _d0;

            _d1 = (3 + 2 * c_0 - 2 * c_0 * c_0 - 3 * c_0 * c_0 * c_0) / _d0;
            _d2 = (3 - 2 * c_0 - 2 * c_0 * c_0 + 3 * c_0 * c_0 * c_0) / _d0;
            _d3 = (1 - 2 * c_0 + 2 * c_0 * c_0 - c_0 * c_0 * c_0) / _d0;

            _ac3 = 0;
            _ac2 = 0;
            _ac1 = 0;

            _la3 = 0;
            _la2 = 0;
            _la1 = 0;

            _u3 = 0;
            _u2 = 0;
            _u1 = 0;

            _rg2Warmup = true;
        }

        /// <summary>
        /// Integrates the acceleration and laser sample into elevation. The last elevation is held while the speed is below the stop-and-go threshold.
        /// </summary>
        public double Integrate(double Accel, double Laser, double SpeedInSec)
        {
            // Warm up the filter the first time
            if (_rg2Warmup)
            {
                // Filling the laser history with the first reading means the zero-sum laser taps
                // see no step from an all-zero history on the first output.
                _la1 = _la2 = _la3 = Laser;
                _rg2Warmup = false;
            }
            // At or below the gate the filter is not advanced, so the histories stay put. The
            // previous elevation is returned, which is 0 until a sample passes.
            if (SpeedInSec > _stopAndGoThreshold)
            {
                _elevationFiltered = Rg2Filter(Accel, Laser);
            }
            // Once _stopAndGoInit is set and the speed exceeds 35.2, the gate rises from 8.0 to
            // 35.2 for all later samples.
            if (_stopAndGoInit && SpeedInSec > THRESHOLD_STOP_AND_GO)
            {
                _stopAndGoThreshold = THRESHOLD_STOP_AND_GO;
                _stopAndGoInit = false;
            }

            return _elevationFiltered;
        }

        // maintains acceleration filter
        private double Rg2Filter(double Accel, double Laser)
        {
            var Output = _a0 * Accel
                            + _a1 * _ac1
                            + _a2 * _ac2
                            + _a3 * _ac3
                            + _b0 * Laser
                            + _b1 * _la1
                            + _b2 * _la2
                            + _b3 * _la3
                            - _d1 * _u1
                            - _d2 * _u2
                            - _d3 * _u3;

            // The shifts come after Output is computed because the equation reads the previous
            // samples; within each group the oldest slot moves first, so nothing is overwritten
            // early.
            _ac3 = _ac2;
            _ac2 = _ac1;
            _ac1 = Accel;

            _la3 = _la2;
            _la2 = _la1;
            _la1 = Laser;

            _u3 = _u2;
            _u2 = _u1;
            _u1 = Output;

            return Output;
        }
    }
}
