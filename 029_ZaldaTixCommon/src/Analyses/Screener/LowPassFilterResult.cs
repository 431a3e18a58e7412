using ZaldaTix.Common.Analyses.RSE;
using LORDATIX.Profiles;
using LORDATIX.Units;

namespace ZaldaTix.Common.Analyses.Screener
{
    /// <summary>
    /// Outcome of the native low-pass check.
    /// </summary>
    public class LowPassFilterResult
    {
        /// <summary>
        /// Whether or not there was an error while analyzing.
        /// </summary>
        public bool Success { get; }

        /// <summary>
        /// The severity reported by the analysis. Undefined if Success == false.
        /// </summary>
        public LowPassFilterSeverity Severity { get; }

        /// <summary>
        /// Callers pass Undefined severity when success is false.
        /// </summary>
        public LowPassFilterResult(bool success, LowPassFilterSeverity severity)
        {
            Success = success;
            Severity = severity;
        }
    }
}
