using System.Collections.Generic;
using System.Collections.ObjectModel;

namespace ZaldaTix.Common.Analyses.Screener
{
    /// <summary>
    /// Holds the parameters and results for a straightedge filter.
    /// </summary>
    public class StraightedgeResult
    {
        /// <summary>
        /// Success of the filter analysis. 
        /// </summary>
        public bool Success { get; }

        /// <summary>
        /// List of deviations identified in the profile data.
        /// </summary>
        public ReadOnlyCollection<StraightedgeDeviation> Deviations { get; }

        /// <summary>
        /// Initializes a new instance of the <see cref="StraightedgeResult"/> class.
        /// </summary>
        /// <param name="success">Whether there were errors when computing.</param>
        /// <param name="deviations">Deviations found during the filter analysis.</param>
        public StraightedgeResult(bool success, IList<StraightedgeDeviation> deviations)
        {
            // Success and the deviation list are stored independently, so a failed result can
            // still carry deviations.
            Success = success;
            // The read-only collection wraps the caller's list rather than copying it, so later
            // changes to that list still show through Deviations.
            Deviations = new ReadOnlyCollection<StraightedgeDeviation>(deviations);
        }
    }
}
