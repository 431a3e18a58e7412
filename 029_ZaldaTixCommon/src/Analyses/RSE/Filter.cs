using System;

namespace ZaldaTix.Common.Analyses.RSE
{
    public sealed class Filter
    {
        private float StraightedgeLength { get; set;  }

        public Filter(float aStraightedgeLength)
        {
            StraightedgeLength = aStraightedgeLength;
        }

        public DeviationResult Analyze(float sampleInterval, float[] elevation)
        {
            int deviationStart;
            int deviationEnd;
            // The output array is sized to match the input, because the native code writes one
            // deviation value per sample.
            float[] deviations = new float[elevation.Length];
            var fortranEvent = new FortranEvent();
            try
            {
                // A return value of 1 means success; any other value is reported through
                // fortranEvent.
                if (NativeMethods.RseDllDrv(elevation.Length, sampleInterval, StraightedgeLength, elevation, deviations, out float rms, out deviationStart, out deviationEnd, ref fortranEvent) == 1)
                {
                    // If stop is not greater than start, no deviation range was found, and this is
                    // treated as a failure.
                    if(deviationEnd <= deviationStart)
                    {
                        // we dont expect this to happen during normal analysis since the RSE dll will update the index only when
                        // it can find a deviation. In this case it will be initialized values before calling dll - so the start index
                        // will not be less than the end. In that case - it means there are no devations least that could be found
                        // within the templated length
                        return new DeviationResult(fortranEvent);
                    }
                    else
                    {
                        return new DeviationResult(deviations, LORDATIX.Units.eUnit.Meters, deviationStart, deviationEnd);
                    }
                }
                else
                {
                    return new DeviationResult(fortranEvent);
                }
            }
            catch (Exception ex)
            {
                // Exceptions such as a missing DLL or a bad entry point come back as a failed
                // result instead of being thrown.
                return new DeviationResult(ex);
            }
        }
    }
}
