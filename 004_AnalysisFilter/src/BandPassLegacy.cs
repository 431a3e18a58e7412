/*
 * Chains a HighPassLegacy and a LowPassLegacy on the same sample spacing. Each sample or array
 * goes through the high-pass stage and then the low-pass stage, and each stage keeps its own
 * running state between calls.
 */
namespace Analysis.Filter
{
    public class BandPassLegacy
    {
        HighPassLegacy _hpf;
        LowPassLegacy _lpf;
        public BandPassLegacy(double samplespacing, double lowfilter, double highfilter)
        {
            _hpf = new HighPassLegacy(samplespacing, highfilter);
            _lpf = new LowPassLegacy(samplespacing, lowfilter);

        }

        void InitializeFilter(double startingpoint, int ramplength)
        {
            _hpf.InitializeFilter(startingpoint, ramplength);
            _lpf.InitializeFilter(startingpoint, ramplength);
        }

        public void ForwardFilter(ref double[] y)
        {
            _hpf.ForwardFilter(ref y);
            _lpf.ForwardFilter(ref y);

        }
        /// <summary>
        /// Both stages walk the array end to start and carry on from the state any earlier call
        /// left. They are not reset first.
        /// </summary>
        public void ReverseFilter(ref double[] y)
        {
            _hpf.ReverseFilter(ref y);
            _lpf.ReverseFilter(ref y);

        }

        public double Filter(double y)
        {
            return _lpf.Filter(_hpf.Filter(y));
        }



    }
}
