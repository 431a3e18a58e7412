/*
 * Declares the screener operations: a full Analyze over data files, plus individual checks on
 * elevation arrays for high-pass and low-pass filtering and PSD skew, a sample interval check, and
 * searches for straightedge responses above or below a threshold.
 */
using ZaldaTix.Common.Analyses.RSE;
using System.Collections.ObjectModel;
using LORDATIX.Profiles;

namespace ZaldaTix.Common.Analyses.Screener
{
    /// <summary>
    /// Defines the screener analysis operations
    /// </summary>
    public interface IAnalyzer
    {
        void Analyze(Analysis analysis, DataFileCollection files);

        HighPassFilterResult AnalyzeHighPassFilter(float[] elevation, float sampleInterval);

        LowPassFilterResult AnalyzeLowPassFilter(float[] elevation, float sampleInterval);

        SampleIntervalResult AnalyzeSampleInterval(float sampleInterval);

        SkewedPsdResult AnalyzeSkewedPsd(float[] elevation, float sampleInterval);

        Collection<StraightedgeDeviation> FindHighStraightedgeResponse(DeviationResult profileDeviation, float threshold);

        Collection<StraightedgeDeviation> FindLowStraightedgeResponse(DeviationResult profileDeviation, float threshold);

        /// <summary>
        /// Spikes are searched in wavelength filter results rather than in raw elevation.
        /// </summary>
        Collection<Segment2> FindSpikes(WavelengthFilterResults filterResult, float threshold);
    }
}
