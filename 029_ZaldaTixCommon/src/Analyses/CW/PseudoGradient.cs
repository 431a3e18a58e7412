/*
 * Result types for the curl and warp analysis. ProfileResult ties the file, profile and section
 * keys to a PseudoGradientResult and a RideQualityResult. Each of those results holds its values
 * together with their unit, and its SetUnits converts them to the display unit taken from
 * UnitInformation, then records that unit.
 */
using ZaldaTix.Common.Analyses.RQ;
using System;
using LORDATIX.Properties;
using LORDATIX.Units;

namespace ZaldaTix.Common.Analyses.CW
{
    public class ProfileResult
    {
        public string FileKey { get; }

        public string ProfileKey { get; }

        public string SectionKey { get; }

        public PseudoGradientResult PseudoGradient { get; }

        public RideQualityResult RideQuality { get; }

        public ProfileResult(string fileKey, string profileKey, string sectionKey, PseudoGradientResult pseudoGradient, RideQualityResult rideQuality)
        {
            FileKey = fileKey;
            ProfileKey = profileKey;
            SectionKey = sectionKey;

            PseudoGradient = pseudoGradient;
            RideQuality = rideQuality;
        }
    }

    public class PseudoGradientResult
    {
        public float Mean { get; private set; }

        public eUnit Unit { get; private set; }

        public float[] PseudoGradient { get; }

        /// <summary>
        /// Holds slab-center sample indices, which SetUnits leaves unconverted.
        /// </summary>
        public double[] LocationIndex { get; }

        public PseudoGradientResult(float[] pseudoGradient, double[] locationIndex, float mean, eUnit unit)
        {
            Mean = mean;
            Unit = unit;

            PseudoGradient = pseudoGradient;
            LocationIndex = locationIndex;
        }

        /// <summary>
        /// Metric settings choose microstrains per millimeter; otherwise microstrains per inch.
        /// Unit is updated after conversion, so a second call converts from the already-updated
        /// unit.
        /// </summary>
        internal void SetUnits(UnitInformation units)
        {
            var unit = units.UsingMetric ? eUnit.MicrostrainsPerMillimeter : eUnit.MicrostrainsPerInch;
            UnitConversion.ConvertArray(PseudoGradient, Unit, unit);
            UnitConversion.ConvertScalar(Mean, out float mean, Unit, unit);

            Mean = mean;
            Unit = unit;
        }
    }

    public class RideQualityResult
    {
        public float Value { get; private set; }

        public eUnit Unit { get; private set; }

        public RideQualityIndex Index { get; }

        public RideQualityResult(RideQualityIndex index, float value, eUnit unit)
        {
            Index = index;
            Value = value;
            Unit = unit;
        }

        internal void SetUnits(UnitInformation units)
        {
            // The target is the configured ride quality unit, whatever index the result holds.
            var unit = units.RideQualityUnit;
            UnitConversion.ConvertScalar(Value, out float value, Unit, unit);
            Value = value;
            Unit = unit;
        }
    }
}
