using ZaldaTix.Common.Analyses.RSE;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using LORDATIX.Profiles;
using LORDATIX.Units;

namespace ZaldaTix.Common.Analyses.Screener
{
    /// <summary>
    /// Threshold and ThresholdUnit are 0 and the default unit on failure.
    /// </summary>
    public class SpikeResult
    {
        /// <summary>
        /// Whether or not there was an error while analyzing.
        /// </summary>
        public bool Success { get; }

        /// <summary>
        /// Holds the filter output even on failure; its absolute indices are set only when
        /// successful.
        /// </summary>
        public WavelengthFilterResults FilteredProfile { get; }

        /// <summary>
        /// The height that is considered to be a spike
        /// </summary>
        public double Threshold { get; }
        public eUnit ThresholdUnit { get; }
        public ReadOnlyCollection<Segment2> Spikes { get; }

        public SpikeResult(bool success, IList<Segment2> spikes, WavelengthFilterResults filteredProfile, float threshold, eUnit thresholdUnit)
        {
            Success = success;
            // Wraps without copying.
            Spikes = new ReadOnlyCollection<Segment2>(spikes);
            Threshold = threshold;
            ThresholdUnit = thresholdUnit;
            FilteredProfile = filteredProfile;
        }
    }
}
