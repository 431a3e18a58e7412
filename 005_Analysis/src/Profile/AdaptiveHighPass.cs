/*
 * Holds the parameters for a speed-dependent high-pass cutoff. CutOffFrequencyHz blends a fixed
 * low-speed cutoff with vx divided by the cutoff wavelength, using a logistic weight centred on
 * _v0 whose steepness is _alpha. Four preset instances are exposed as static fields.
 */
using System;

namespace Analysis.Profile
{
    internal class AdaptiveHighPass
    {
        private double _fLs = 0.45;
        private double _lambdaC = 105.91;
        private double _v0 = 2.778;
        private double _alpha = 2.5;

        internal AdaptiveHighPass(double frequencyLs = 0.45, double lambdaC = 105.91, double v0 = 2.778, double alpha = 2.5)
        {
            _fLs = frequencyLs;
            _lambdaC = lambdaC;
            _v0 = v0;
            _alpha = alpha;
        }

        /// <summary>
        /// Well below _v0 the exponential tends to 0 and the result tends to _fLs; well above _v0
        /// the result tends to vx / _lambdaC. For Default at vx = 2.778 the exponential is 1,
        /// giving (0.45 + 2.778 / 105.91) / 2 ≈ 0.238.
        /// </summary>
        internal double CutOffFrequencyHz(double vx)
        {
            var polynomial = Math.Exp(_alpha * (vx - _v0));
            return (_fLs + vx / _lambdaC * polynomial) / (1 + polynomial);
        }

        internal double CutOffWavelengthM
        {
            get { return _lambdaC; }
            set { _lambdaC = value; }
        }

        /// <summary>
        /// These static instances are shared, so setting CutOffWavelengthM on one changes it for
        /// every caller that uses that preset.
        /// </summary>
        internal static AdaptiveHighPass Default = new AdaptiveHighPass(0.45, 105.91,
            2.778, 2.5);

        internal static AdaptiveHighPass HS = new AdaptiveHighPass(0.45, 200,
            4.47, 1.125);

        internal static AdaptiveHighPass LW = new AdaptiveHighPass(0.45, 200,
            2.778, 2.5);

        internal static AdaptiveHighPass RTP = new AdaptiveHighPass(0.45, 105.91,
           1.2192, 2.5); //4 FPS
    }
}
