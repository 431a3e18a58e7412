using System.Collections.Generic;
using LORDATIX.Properties;

namespace ZaldaTix.Common.Analyses.OWL
{
    /// <summary>
    /// The outputs from an OWL analysis for one profile plus some general information
    /// to be used by report generators and other programs.
    /// </summary>
    public sealed class Results
    {
        /// <summary>
        /// Collects the indexed properties so they can be handled as a group.
        /// </summary>
        private PropertyCollection Properties { get; } = new PropertyCollection();
        
        /// The Wheel Influence Measure Indexes after cropping.
        public TGSingleArray WIMIndexCropped { get; } = new TGSingleArray(PropertyID.WIMIndexCropped);

        /// Start index before cropping.
        public TGInt32 UncroppedStartIndex { get; } = new TGInt32(PropertyID.UncroppedStartIndex);

        /// End index befor cropping.
        public TGInt32 UncroppedStopIndex { get; } = new TGInt32(PropertyID.UncroppedStopIndex);

        /// <summary>
        /// The comparison profile defaults to an empty result and can be replaced.
        /// </summary>
        public WavelengthFilterResults ComparisonProfile { get; set; } = new WavelengthFilterResults();

        public ICollection<SegmentStats> AcceptableSegments { get; } = new List<SegmentStats>();

        public Results()
        {
            // The index starts in meters per kilometer; SetUnitSystem later switches it to the
            // ride-quality unit of the given units.
            WIMIndexCropped.SetUnit(LORDATIX.Units.eUnit.MetersPerKM, false);
            Properties.Add(WIMIndexCropped);
            Properties.Add(UncroppedStartIndex);
            Properties.Add(UncroppedStopIndex);
        }

        public void SetUnitSystem(UnitInformation units)
        {
            // Only the WIM index changes unit; the start and stop indexes are plain sample counts.
            WIMIndexCropped.SetUnit(units.RideQualityUnit, true);
        }

        private static class PropertyID
        {
            internal const int WIMIndexCropped = 1;
            internal const int UncroppedStartIndex = 2;
            internal const int UncroppedStopIndex = 3;
        }
    }
}
