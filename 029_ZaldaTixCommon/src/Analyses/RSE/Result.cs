/*
 * Holds what Analyzer produces for one selected profile. It keeps the deviation values cropped to
 * the native start and stop, and those bounds shifted to whole-file indexes. It also keeps the
 * stretches whose absolute deviation passes the threshold and the percent of the cropped span they
 * cover.
 */
using System.Collections.Generic;
using LORDATIX.Properties;

namespace ZaldaTix.Common.Analyses.RSE
{
    public sealed class Result : TGClass
    {
        public TGSingleArray DeviationCropped { get; }

        public TGInt32 UncroppedStartIndex { get; }

        public TGInt32 UncroppedStopIndex { get; }

        public TGSingle DeviationPercent { get; }

        public FortranEvent FortranEvent { get; set; }

        public ICollection<SegmentStats> DeviationSegments { get; }

        public Result()
        {
            DeviationCropped = new TGSingleArray(0);
            DeviationCropped.InitializeUnits(LORDATIX.Units.eUnit.Inches, LORDATIX.Units.eUnit.Inches, LORDATIX.Units.eUnit.Millimeters);

            UncroppedStartIndex = new TGInt32(0);
            UncroppedStopIndex = new TGInt32(0);
            DeviationPercent = new TGSingle(0);
            DeviationSegments = new System.Collections.ObjectModel.Collection<SegmentStats>();
        }

        /// <summary>
        /// Only the deviation array and each segment's values carry units; the indexes and the
        /// percent stay as set.
        /// </summary>
        public override void SetUnitSystem(bool abMetric)
        {
            DeviationCropped.SetUnitSystem(abMetric);

            foreach (var seg in DeviationSegments)
            {
                seg.SetUnitSystem(abMetric);
            }
        }
    }
}
