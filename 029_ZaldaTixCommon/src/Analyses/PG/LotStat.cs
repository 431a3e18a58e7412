/*
 * Copies one lot's statistics from the native struct into properties for reports. The index bounds
 * are plain integers and the four BB values are in millimeters. The raw and rounded PI are stored
 * in millimeters per kilometer and switch unit systems through SetUnits. Valid records whether
 * both PI values from the native code are non-negative.
 */
using LORDATIX.Properties;
using LORDATIX.Units;

namespace ZaldaTix.Common.Analyses.PG
{
    public sealed class LotStat
    {
        public int StartIndex { get; }
        public int StopIndex { get; }
        public TGSingle UpperBBStart { get; }
        public TGSingle UpperBBStop { get; }
        public TGSingle LowerBBStart { get; }
        public TGSingle LowerBBStop { get; }
        public TGSingle RawPI { get; }
        public TGSingle RoundedPI { get; }
        public bool Valid { get; }

        internal LotStat(NativeMethods.FortranLotStat aoFortranLotStat)
        {
            UpperBBStart = new TGSingle(0);
            UpperBBStart.InitializeUnits(eUnit.Millimeters);
            UpperBBStop = new TGSingle(0);
            UpperBBStop.InitializeUnits(eUnit.Millimeters);
            LowerBBStart = new TGSingle(0);
            LowerBBStart.InitializeUnits(eUnit.Millimeters);
            LowerBBStop = new TGSingle(0);
            LowerBBStop.InitializeUnits(eUnit.Millimeters);
            RawPI = new TGSingle(0);
            // The PI values get three units, the same form Result uses for its trace, so
            // SetUnitSystem can change them; the BB values keep millimeters only.
            RawPI.InitializeUnits(eUnit.MillimeterPerMeter, eUnit.InchesPerMile, eUnit.MillimetersPerKilometer);
            RoundedPI = new TGSingle(0);
            RoundedPI.InitializeUnits(eUnit.MillimeterPerMeter, eUnit.InchesPerMile, eUnit.MillimetersPerKilometer);

            StartIndex = aoFortranLotStat.StartIndex;
            StopIndex = aoFortranLotStat.StopIndex;
            UpperBBStart.SetValue(aoFortranLotStat.UpperBBStart);
            UpperBBStop.SetValue(aoFortranLotStat.UpperBBStop);
            LowerBBStart.SetValue(aoFortranLotStat.LowerBBStart);
            LowerBBStop.SetValue(aoFortranLotStat.LowerBBStop);
            // The unit is named explicitly because the native PI values are in millimeters per
            // kilometer, not the first unit given above.
            RawPI.SetValue(aoFortranLotStat.RawPI, eUnit.MillimetersPerKilometer);
            RoundedPI.SetValue(aoFortranLotStat.RoundedPI, eUnit.MillimetersPerKilometer);

            // Computed from the raw native numbers. Example: RawPI 125 with RoundedPI -1 gives
            // false.
            Valid = (aoFortranLotStat.RawPI >= 0) && (aoFortranLotStat.RoundedPI >= 0);
        }

        public void SetUnits(bool abMetric)
        {
            // Only the two PI values change unit system; the BB values stay in millimeters.
            RawPI.SetUnitSystem(abMetric);
            RoundedPI.SetUnitSystem(abMetric);
        }
    }
}
