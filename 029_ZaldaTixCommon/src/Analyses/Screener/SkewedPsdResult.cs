using ZaldaTix.Common.Analyses.RSE;
using LORDATIX.Profiles;
using LORDATIX.Units;

namespace ZaldaTix.Common.Analyses.Screener
{
    /// <summary>
    /// Severity holds the skew type, not a severity level.
    /// </summary>
    public class SkewedPsdResult
    {
        /// <summary>
        /// Whether or not there was an error while analyzing.
        /// </summary>
        public bool Success { get; }

        /// <summary>
        /// The skew type reported by the analysis. Undefined if Success == false.
        /// </summary>
        public SkewedPsdType Severity { get; }

        public SkewedPsdResult(bool success, SkewedPsdType severity)
        {
            Success = success;
            Severity = severity;
        }
    }
}
