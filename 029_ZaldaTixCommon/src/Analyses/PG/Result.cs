/*
 * Collects one profile's profilograph outputs: the cropped trace and its index range from
 * Filter.CreateTrace, the lot and defect lists from Filter.RunFilter, and a native event record.
 * SetUnitSystem switches the trace and every lot's PI units, so lots added after a call keep their
 * own units until it runs again.
 */
using System.Collections.Generic;
using LORDATIX.Profiles;
using LORDATIX.Properties;
using LORDATIX.Units;

namespace ZaldaTix.Common.Analyses.PG
{
    public sealed class Result : TGClass
    {
        public TGInt32 DistanceStartIndex { get; } = new TGInt32(0);
        public TGInt32 DistanceStopIndex { get; } = new TGInt32(0);
        public TGSingleArray TraceCropped { get; } = new TGSingleArray(0);
        public FortranEvent FortranEvent { get; set; }
        public IList<DefectStat> DefectStats { get; } = new List<DefectStat>();
        public IList<LotStat> LotStats { get; } = new List<LotStat>();

        public Result()
        {
            TraceCropped.InitializeUnits(eUnit.Millimeters, eUnit.Inches, eUnit.Millimeters);
        }

        public override void SetUnitSystem(bool abMetric)
        {
            TraceCropped.SetUnitSystem(abMetric);
            foreach (var stat in LotStats)
            {
                stat.SetUnits(abMetric);
            }
        }
    }
}
