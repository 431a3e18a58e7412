/*
 * Converts scalar values between units of length, area, speed, IRI, temperature and sample rate.
 * Length, area, speed and IRI go through a GetConversionFactor overload, which divides the source
 * unit's size in a common base (meters, meters per second, inches per mile) by the target's size;
 * area squares the length factor. Temperature applies an offset formula, and sample rate switches
 * on the unit pair because samples per foot is the reciprocal of spacing. Only the LengthUnits
 * factor overload is public.
 */
using System;

namespace UnitsLib
{
    public class UnitConverter
    {
        /// <summary>
        /// The result is length times the size of fromUnits in meters divided by the size of
        /// toUnits in meters; for example, 2 Miles to Kilometers gives 2 * 1609.344 / 1000 =
        /// 3.218688.
        /// </summary>
        public static double Convert(double length, LengthUnits fromUnits, LengthUnits toUnits)
        {
            return length * GetConversionFactor(fromUnits, toUnits);
        }

        public static double Convert(double iri, IriUnits fromUnits, IriUnits toUnits)
        {
            return iri * GetConversionFactor(fromUnits, toUnits);
        }

        public static double Convert(double speed, SpeedUnits fromUnits, SpeedUnits toUnits)
        {
            return speed * GetConversionFactor(fromUnits, toUnits);
        }

        public static double Convert(double area, AreaUnits fromUnits, AreaUnits toUnits)
        {
            return area * GetConversionFactor(fromUnits, toUnits);
        }

        /// <summary>
        /// 100 Celsius gives 100 * 9 / 5 + 32 = 212. Any pair that is neither Celsius-to-Fahrenheit
        /// nor Fahrenheit-to-Celsius, which means the same scale on both sides, returns the input
        /// unchanged.
        /// </summary>
        public static double Convert(double temperature, TemperatureUnits fromUnits, TemperatureUnits toUnits)
        {
            if (fromUnits == TemperatureUnits.Celsius && toUnits == TemperatureUnits.Fahrenheit)
            {
                return temperature * 9.0 / 5.0 + 32.0;
            }
            else if (fromUnits == TemperatureUnits.Fahrenheit && toUnits == TemperatureUnits.Celsius)
            {
                return (temperature - 32.0) * 5.0 / 9.0;
            }
            else
                return temperature;
        }

        /// <summary>
        /// SamplesPerFt is the reciprocal of spacing, so any conversion into or out of it divides a
        /// per-foot constant by sr; 4 samples per foot gives 12 / 4 = 3 in per sample. An sr of 0
        /// yields infinity under double division rather than throwing. When both units match, sr is
        /// returned as is.
        /// </summary>
        public static double Convert(double sr, SampleRateUnits fromUnits, SampleRateUnits toUnits)
        {
            switch (fromUnits)
            {
                case SampleRateUnits.SamplesPerFt:

                    switch (toUnits)
                    {
                        case SampleRateUnits.InPerSample:
                            return Conversions.FEET_TO_INCHES / sr;

                        case SampleRateUnits.MMPerSample:
                            return Conversions.FEET_TO_MILLIMETERS / sr;

                        default:
                            return sr; // No change
                    }
                case SampleRateUnits.InPerSample:
                    switch (toUnits)
                    {
                        case SampleRateUnits.SamplesPerFt:
                            return Conversions.FEET_TO_INCHES / sr;

                        case SampleRateUnits.MMPerSample:
                            // Inches and millimeters per sample are both spacings, so this
                            // conversion multiplies rather than divides.
                            return Conversions.INCHES_TO_MILLIMETERS * sr;

                        default:
                            return sr; // No change
                    }
                case SampleRateUnits.MMPerSample:
                    switch (toUnits)
                    {
                        case SampleRateUnits.SamplesPerFt:
                            return Conversions.FEET_TO_MILLIMETERS / sr;

                        case SampleRateUnits.InPerSample:
                            return sr / Conversions.INCHES_TO_MILLIMETERS;

                        default:
                            return sr; // No change
                    }
                default:
                    return sr;
            }
        }

        /// <summary>
        /// Overwrites the caller's array in place, using a factor computed once for every element;
        /// an empty array is left as it is.
        /// </summary>
        public static void Convert(double[] lengths, LengthUnits fromUnits, LengthUnits toUnits)
        {
            double factor = GetConversionFactor(fromUnits, toUnits);
            for (int i = 0; i < lengths.Length; i++)
                lengths[i] = lengths[i] * factor;
        }

        /// <summary>
        /// Leaves inArray untouched and fills a new array of the same length with the converted
        /// values.
        /// </summary>
        public static void CopyAndConvert(double[] inArray, LengthUnits fromUnits, LengthUnits toUnits, out double[] outArray)
        {
            double factor = GetConversionFactor(fromUnits, toUnits);
            outArray = new double[inArray.Length];
            for (int i = 0; i < inArray.Length; i++)
                outArray[i] = inArray[i] * factor;
        }

        #region Conversions
        /// <summary>
        /// For Feet to Inches, fromRatio is 0.3048 and toRatio is 0.0254, which gives a factor of
        /// 12.
        /// </summary>
        public static double GetConversionFactor( LengthUnits fromUnits, LengthUnits toUnits)
        {
            double toRatio = MetersRatio(toUnits);
            double fromRatio = MetersRatio(fromUnits);

            return fromRatio / toRatio;
        }

        #region Meters Ratios
        static readonly double METERS_PER_MILLIMETER = 0.001;
        static readonly double METERS_PER_CENTIMETER = 0.010;
        static readonly double METERS_PER_KILOMETER = 1000;
        static readonly double METERS_PER_INCH = 0.0254;
        static readonly double METERS_PER_FOOT = 0.3048;
        static readonly double METERS_PER_MILE = 1609.344;
        static readonly double METERS_PER_YARD = 0.9144;
        /// <summary>
        /// Written as an exact fraction so that US feet differ slightly from the 0.3048 m
        /// international foot.
        /// </summary>
        static readonly double METERS_PER_US_FOOT = 1200.0 / 3937.0;
        static readonly double METERS_PER_THOU = 0.0000254;

        /// <summary>
        /// Undefined and MetersFraction match no case and keep the starting 1.0, so they convert as
        /// meters.
        /// </summary>
        static private double MetersRatio(LengthUnits unit)
        {
            double ratio = 1.0; // It's 1 for meters!
            switch (unit)
            {
                case LengthUnits.Millimeters:
                    ratio = METERS_PER_MILLIMETER;
                    break;
                case LengthUnits.Meters:
                    ratio = 1.0;
                    break;
                case LengthUnits.Kilometers:
                    ratio = METERS_PER_KILOMETER;
                    break;
                case LengthUnits.Inches:
                    ratio = METERS_PER_INCH;
                    break;
                case LengthUnits.Feet:
                    ratio = METERS_PER_FOOT;
                    break;
                case LengthUnits.Miles:
                    ratio = METERS_PER_MILE;
                    break;
                case LengthUnits.Yards:
                    ratio = METERS_PER_YARD;
                    break;
                case LengthUnits.USFeet:
                    ratio = METERS_PER_US_FOOT;
                    break;
                case LengthUnits.THOU:
                    ratio = METERS_PER_THOU;
                    break;
            }
            return ratio;
        }
        #endregion

        /// <summary>
        /// Area scales with the square of length, so MetersSquared to FeetSquared gives (1 /
        /// 0.3048)^2, about 10.764.
        /// </summary>
        private static double GetConversionFactor(AreaUnits fromUnits, AreaUnits toUnits)
        {
            // Convert area units to length units to get the correct conversion factor between the two
            LengthUnits fromLength = AreaUnitToRootUnit(fromUnits);
            LengthUnits toLength = AreaUnitToRootUnit(toUnits);
            
            return Math.Pow(GetConversionFactor(fromLength, toLength), 2.0);
        }

        /// <summary>
        /// An AreaUnits value with no case maps to Undefined, which MetersRatio then treats as
        /// meters.
        /// </summary>
        private static LengthUnits AreaUnitToRootUnit(AreaUnits a)
        {
            LengthUnits u = LengthUnits.Undefined;

            switch (a)
            {
                case AreaUnits.FeetSquared:
                    u = LengthUnits.Feet;
                    break;
                case AreaUnits.InchesSquared:
                    u = LengthUnits.Inches;
                    break;
                case AreaUnits.MetersSquared:
                    u = LengthUnits.Meters;
                    break;
                case AreaUnits.MillimetersSquared:
                    u = LengthUnits.Millimeters;
                    break;
                case AreaUnits.KilometersSquared:
                    u = LengthUnits.Kilometers;
                    break;
                case AreaUnits.MilesSquared:
                    u = LengthUnits.Miles;
                    break;
            }
            return u;
        }

        private static double GetConversionFactor(SpeedUnits fromUnits, SpeedUnits toUnits)
        {
            double toRatio = MetersPerSecondRatio(toUnits);
            double fromRatio = MetersPerSecondRatio(fromUnits);

            return fromRatio / toRatio;
        }

        /// <summary>
        /// The ratio is the meters in one distance unit divided by the seconds in one time unit.
        /// MilesPerHour gives 1609.344 / 3600 = 0.44704 m/s. MetersPerSecond keeps 1 / 1,
        /// MetersPerMinute sets only the time, and MillimetersPerSecond sets only the distance.
        /// </summary>
        private static double MetersPerSecondRatio(SpeedUnits units)
        {
            double distanceR = 1.0;
            double timeR = 1.0;
            switch (units)
            {
                case SpeedUnits.CentimetersPerSecond:
                    distanceR = METERS_PER_CENTIMETER;
                    timeR = 1.0; // per second
                    break;
                case SpeedUnits.FeetPerMin:
                    distanceR = METERS_PER_FOOT;
                    timeR = 60.0; // per minute; this has to be over because it's x FPM
                    break;
                case SpeedUnits.FeetPerSecond:
                    distanceR = METERS_PER_FOOT;
                    timeR = 1.0; // per second
                    break;
                case SpeedUnits.KilometersPerHour:
                    timeR = 60.0 * 60.0; // per hour
                    distanceR = METERS_PER_KILOMETER;
                    break;
                case SpeedUnits.MetersPerMinute:
                    timeR = 60.0;
                    break;
                case SpeedUnits.MilesPerHour:
                    distanceR = METERS_PER_MILE;
                    timeR = 60.0 * 60.0; // per hour
                    break;
                case SpeedUnits.MillimetersPerSecond:
                    distanceR = METERS_PER_MILLIMETER;
                    break;
            }
            return distanceR / timeR; // Reverse these to make distance per time and not time per distance (which would happen without this)
        }

        /// <summary>
        /// Inches per mile is the base with ratio 1, while MetersPerKilometer counts as 63.36 of
        /// it; 2 m/km to in/mi gives 2 * 63.36 / 1 = 126.72, and identical units give 1.
        /// </summary>
        private static double GetConversionFactor(IriUnits fromUnits, IriUnits toUnits)
        {
            double fromRatio = 1.0;
            double toRatio = 1.0;

            if (fromUnits == IriUnits.MetersPerKilometer)
                fromRatio = Conversions.METERS_PER_KILOMETER_TO_INCHES_PER_MILE;
            if (toUnits == IriUnits.MetersPerKilometer)
                toRatio = Conversions.METERS_PER_KILOMETER_TO_INCHES_PER_MILE;

            return fromRatio / toRatio;
        }
        #endregion
    }
}
