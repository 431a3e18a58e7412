/*
 * Removes slow drift from a height signal sample by sample, passing it through a first-order then
 * a second-order Butterworth high-pass that keep history across calls.
 */
namespace Analysis.Profile
{
    internal class Height
    {
        private Butterworth _hpfS1;
        private Butterworth _hpfS2;

        internal Height(double hpSamplePeriod, double hpfHz)
        {
            _hpfS1 = new Butterworth(Pass.High, Stage.First, hpSamplePeriod, hpfHz);
            _hpfS2 = new Butterworth(Pass.High, Stage.Second, hpSamplePeriod, hpfHz);
        }

        internal double Offset(double height)
        {
            return _hpfS2.Filter(_hpfS1.Filter(height));
        }
    }
}
