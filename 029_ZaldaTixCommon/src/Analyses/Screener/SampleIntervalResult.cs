/*
 * Records whether a file's sample interval exceeded the limit tested in
 * Analyzer.AnalyzeSampleInterval.
 */
using LORDATIX.Profiles;
using LORDATIX.Units;

namespace ZaldaTix.Common.Analyses.Screener
{
    public class SampleIntervalResult
    {
        public bool IsTooLarge { get; }

        public SampleIntervalResult(bool isTooLarge)
        {
            IsTooLarge = isTooLarge;
        }
    }
}
