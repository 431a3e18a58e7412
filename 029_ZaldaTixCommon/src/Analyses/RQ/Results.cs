/*
 * Holds the outputs of ride-quality calculations as TG property objects, so they can be registered
 * with Properties and switched between unit systems. ResultsFull carries one statistic for a whole
 * run. ResultsContinuous holds a cropped output series with its uncropped bounds, its cropped
 * leave-out status, a histogram and deviation segments, and passes unit-system changes on to the
 * histogram and to each segment.
 */
using System.Collections.Generic;
using System.Collections.ObjectModel;
using LORDATIX.Profiles;
using LORDATIX.Properties;
using LORDATIX.Units;

namespace ZaldaTix.Common.Analyses.RQ
{
    public class ResultsContinuous : TGClass
    {
        public TGSingleArray OutputCropped { get; }

        public TGInt32 UncroppedStartIndex { get; }

        public TGInt32 UncroppedStopIndex { get; }

        public IList<SegmentStats> DeviationSegments { get; }

        public HistogramResults HistogramResults { get; }

        public TGInt32Array LeaveOutStatusCropped { get; }

        /// <summary>
        /// Property IDs 1 to 4 are local to this object's Properties collection.
        /// </summary>
        public ResultsContinuous(RideQualityIndex aiRQIndex) 
        {
            OutputCropped = new TGSingleArray(1);
            Properties.Add(OutputCropped);
            UncroppedStartIndex = new TGInt32(2);
            Properties.Add(UncroppedStartIndex);
            UncroppedStopIndex = new TGInt32(3);
            Properties.Add(UncroppedStopIndex);
            LeaveOutStatusCropped = new TGInt32Array(4);
            Properties.Add(LeaveOutStatusCropped);
            // A ride number (RN, TwoProfileRN) is dimensionless, so only the other indices get
            // length-per-length units.
            if (aiRQIndex != RideQualityIndex.TwoProfileRN && aiRQIndex != RideQualityIndex.RN)
            {
                OutputCropped.InitializeUnits(eUnit.MillimeterPerMeter, eUnit.InchesPerMile, eUnit.MillimeterPerMeter);
            }

            HistogramResults = new HistogramResults(aiRQIndex);
            DeviationSegments = new Collection<SegmentStats>();
        }

        /// <summary>
        /// The base properties are switched first, then the histogram and every deviation segment.
        /// </summary>
        public override void SetUnitSystem(bool abMetric)
        {
            base.SetUnitSystem(abMetric);
            HistogramResults.SetUnitSystem(abMetric);
            foreach (SegmentStats os in DeviationSegments)
            {
                os.SetUnitSystem(abMetric);
            }
        }
    }

    public class ResultsFull : TGClass
    {
        public TGSingle Statistic { get; }

        /// <summary>
        /// Every index except TwoProfileRN gets length-per-length units here, RN included.
        /// </summary>
        public ResultsFull(RideQualityIndex RQIndex)
        {
            Statistic = new TGSingle(1);
            if (RQIndex != RideQualityIndex.TwoProfileRN)
            {
                Statistic.InitializeUnits(eUnit.MetersPerKM, eUnit.InchesPerMile, eUnit.MetersPerKM);
            }

            Properties.Add(Statistic);
        }
    }
}
