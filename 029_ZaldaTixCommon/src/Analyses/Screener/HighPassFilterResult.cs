using ZaldaTix.Common.Analyses.RSE;
using LORDATIX.Profiles;
using LORDATIX.Units;

namespace ZaldaTix.Common.Analyses.Screener
{
    /// <summary>
    /// Outcome of the native high-pass check.
    /// </summary>
    public class HighPassFilterResult
    {
        /// <summary>
        /// Whether or not there was an error while analyzing.
        /// </summary>
        public bool Success { get; }

        /// <summary>
        /// The severity reported by the analysis. Undefined if Success == false.
        /// </summary>
        public HighPassFilterSeverity Severity { get; }

        /// <summary>
        /// Callers pass Undefined severity when success is false.
        /// </summary>
        public HighPassFilterResult(bool success, HighPassFilterSeverity severity)
        {
            Success = success;
            Severity = severity;
        }
    }
}
