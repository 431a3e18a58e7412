/*
 * Holds the lower and upper thresholds for the two OWL site types as four unit-aware single
 * values, each one registered in a single property collection. The constructor gives every
 * threshold a default in meters per kilometer and lets the metric flag choose between inches per
 * mile and meters per kilometer. Lower and Upper return the pair for a site type, and SetUnits
 * switches all four at once through the collection.
 */
using System;
using System.Diagnostics;
using LORDATIX.Properties;

namespace ZaldaTix.Common.Analyses.OWL 
{
    public sealed class SiteThresholds
    {
        private enum eProperty
        {
            Type1Lower = 1,
            Type1Upper = 2,
            Type2Lower = 3,
            Type2Upper = 4,
        }

        /// <summary>
        /// Owns all four thresholds, so SetUnits can switch their unit system with one call; a
        /// threshold that is not added here is not switched.
        /// </summary>
        private readonly PropertyCollection Properties;

        /// Lower and upper thresholds for Type I and Type II sites
        private TGSingle Type1Lower { get; set; }
        private TGSingle Type1Upper { get; set; }
        private TGSingle Type2Lower { get; set; }
        private TGSingle Type2Upper { get; set; }

        /// <summary>
        /// Returns the threshold object itself rather than its value, so callers see later unit
        /// changes. Type1 and Type2 map to their own lower thresholds; any other value, such as
        /// None, triggers a Debug.Fail assertion in debug builds and returns null.
        /// </summary>
        public TGSingle Lower(OwlSiteType aiSiteType)
        {
            switch (aiSiteType)
            {
                case OwlSiteType.Type1:
                    return Type1Lower;
                case OwlSiteType.Type2:
                    return Type2Lower;
                default:
                    Debug.Fail("OwlSiteType type was not handled properly");
                    return null;
            }
        }

        /// <summary>
        /// Uses the same mapping as Lower, but for the upper thresholds, so callers must handle a
        /// null result for site types other than Type1 and Type2.
        /// </summary>
        public TGSingle Upper(OwlSiteType aiSiteType)
        {
            switch (aiSiteType)
            {
                case OwlSiteType.Type1:
                    return Type1Upper;
                case OwlSiteType.Type2:
                    return Type2Upper;
                default:
                    Debug.Fail("OwlSiteType type was not handled properly");
                    return null;
            }
        }

        public SiteThresholds(bool abUsingMetric)
        {
            // These values are set in meters per kilometer, like the upper
            // thresholds.
            const float Type1LowerDefault = 1.339f;
            const float Type2LowerDefault = 1.861f;

            Properties = new PropertyCollection();

            Type1Lower = new TGSingle((int)eProperty.Type1Lower);
            // The metric flag chooses between the inches-per-mile and meters-per-kilometer units,
            // while SetValue names its unit explicitly, so the stored default is the same for
            // either flag.
            Type1Lower.InitializeUnits(abUsingMetric, LORDATIX.Units.eUnit.InchesPerMile, LORDATIX.Units.eUnit.MetersPerKM);
            Type1Lower.SetValue(Type1LowerDefault, LORDATIX.Units.eUnit.MetersPerKM);
            Properties.Add(Type1Lower);

            Type1Upper= new TGSingle((int)eProperty.Type1Upper);
            Type1Upper.InitializeUnits(abUsingMetric, LORDATIX.Units.eUnit.InchesPerMile, LORDATIX.Units.eUnit.MetersPerKM);
            Type1Upper.SetValue(2.7f, LORDATIX.Units.eUnit.MetersPerKM);
            Properties.Add(Type1Upper);

            Type2Lower= new TGSingle((int)eProperty.Type2Lower);
            Type2Lower.InitializeUnits(abUsingMetric, LORDATIX.Units.eUnit.InchesPerMile, LORDATIX.Units.eUnit.MetersPerKM);
            Type2Lower.SetValue(Type2LowerDefault, LORDATIX.Units.eUnit.MetersPerKM);
            Properties.Add(Type2Lower);

            Type2Upper= new TGSingle((int)eProperty.Type2Upper);
            Type2Upper.InitializeUnits(abUsingMetric, LORDATIX.Units.eUnit.InchesPerMile, LORDATIX.Units.eUnit.MetersPerKM);
            Type2Upper.SetValue(3.752f, LORDATIX.Units.eUnit.MetersPerKM);
            Properties.Add(Type2Upper);
        }

        public void SetUnits(bool abMetric)
        {
            // Switches all four thresholds through the collection filled in the constructor.
            Properties.SetUnitSystem(abMetric);
        }
    }
}
