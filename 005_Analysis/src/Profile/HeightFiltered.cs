/*
 * High-passes a height signal sample by sample through a first-order section feeding a
 * second-order one, with an optional retune of the cutoff on each call.
 */
namespace Analysis.Profile
{
    internal class HeightFiltered
    {
        private Butterworth _hpfS1;
        private Butterworth _hpfS2;

        internal HeightFiltered(double hpSamplePeriod = 0.000333333, double hpfHz = 0.0422)
        {
            // Initialize high pass filter
            _hpfS1 = new Butterworth(Pass.High, Stage.First, hpSamplePeriod, hpfHz);
            _hpfS2 = new Butterworth(Pass.High, Stage.Second, hpSamplePeriod, hpfHz);
        }

        internal double Filtered(double height, double fc = -1)
        {
            // Only a positive fc retunes; the default −1 keeps whatever cutoff was last set, and
            // both sections keep their history.
            if (fc > 0)
            {
                _hpfS1.SetCoefficients(fc);
                _hpfS2.SetCoefficients(fc);
            }

            // Reference Note DoTi189
            return _hpfS2.Filter(_hpfS1.Filter(height));
        }
    }
}
