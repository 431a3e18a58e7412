/*
 * Builds the two fixed display specs, one metric and one US customary, that the options factory
 * stores under the keys "Metric" and "USCS". Each spec sets a unit and a format string for
 * elevation, long distance, short distance and speed.
 */
using LORDATIX.Units;

namespace ZaldaTix.Clarity.Model
{
    public class DataFormatFactory : IDataFormatFactory
    {
        public DataFormatSpec CreateSpec(bool isMetric)
        {
            // The flag only selects between the two builders, and each call returns a new spec, so
            // callers may change what they get back.
            if (isMetric)
            { 
                return CreateMetricSpec();
            }
            
            return CreateUscsSpec();
        }

        private static DataFormatSpec CreateMetricSpec()
        {
            var spec = new DataFormatSpec()
            {
                Name = "Metric"
            };

            // "n2" is the standard number format with group separators and two decimals, so 1234.5
            // becomes "1,234.50" in an en-US culture.
            spec.Elevation.FormatString = "n2";
            spec.Elevation.Unit = UnitId.Meters;

            spec.LongDistance.FormatString = "n2";
            spec.LongDistance.Unit = UnitId.Meters;

            spec.ShortDistance.FormatString = "n3";
            spec.ShortDistance.Unit = UnitId.Millimeters;

            spec.Speed.FormatString = "n1";
            spec.Speed.Unit = UnitId.KPH;

            return spec;
        }

        private static DataFormatSpec CreateUscsSpec()
        {
            var spec = new DataFormatSpec()
            {
                Name = "USCS"
            };

            spec.Elevation.FormatString = "n2";
            spec.Elevation.Unit = UnitId.Feet;

            spec.LongDistance.FormatString = "n2";
            spec.LongDistance.Unit = UnitId.Feet;

            spec.ShortDistance.FormatString = "n3";
            spec.ShortDistance.Unit = UnitId.Inches;

            spec.Speed.FormatString = "n1";
            spec.Speed.Unit = UnitId.MPH;

            return spec;
        }
    }
}
