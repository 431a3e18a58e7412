/*
 * Classifies length units as English or metric, maps them to station formats, converts between
 * units and their short text abbreviations, and formats distances as station strings.
 * GetLengthUnits reverses GetUnitString for its six abbreviations, so a new abbreviation must be
 * added to both. The two FormatStation overloads produce the same formats, one keyed on
 * LengthUnits and one on StationUnits.
 */
using System;

namespace UnitsLib
{
    public class UnitUtil
    {
        /// <summary>
        /// Only Feet, Miles and Inches return true; Yards, USFeet and THOU count as neither English
        /// nor metric here or in IsMetric.
        /// </summary>
        public static bool IsEnglish(LengthUnits units)
        {
            switch (units)
            {
                case LengthUnits.Feet:
                case LengthUnits.Miles:
                case LengthUnits.Inches:
                    return true;
                default:
                    return false;
            }
        }
        
        public static bool IsMetric(LengthUnits units)
        {
            switch (units)
            {
                case LengthUnits.Meters:
                case LengthUnits.Kilometers:
                case LengthUnits.Millimeters:
                    return true;
                default:
                    return false;
            }
        }

        /// <summary>
        /// Miles maps to MileMarker, while Yards, USFeet, THOU, MetersFraction and Undefined all
        /// fall to Distance.
        /// </summary>
        public static StationUnits LengthUnitsToStationUnits(LengthUnits l)
        {
            switch (l)
            {
                case LengthUnits.Feet:
                case LengthUnits.Inches:
                    return StationUnits.English;

                case LengthUnits.Kilometers:
                case LengthUnits.Meters:
                case LengthUnits.Millimeters:
                    return StationUnits.Metric;

                case LengthUnits.Miles:
                    return StationUnits.MileMarker;

                default:
                    return StationUnits.Distance;
            }
        }

        /// <summary>
        /// Only six units have an abbreviation; all others, including Yards and USFeet, return an
        /// empty string.
        /// </summary>
        public static string GetUnitString(LengthUnits units)
        {
            switch (units)
            {
                case LengthUnits.Feet:
                    return "ft";
                case LengthUnits.Inches:
                    return "in";
                case LengthUnits.Kilometers:
                    return "km";
                case LengthUnits.Meters:
                    return "m";
                case LengthUnits.Miles:
                    return "mi";
                case LengthUnits.Millimeters:
                    return "mm";
                default:
                    return String.Empty;
            }
        }

        public static string GetUnitString(AreaUnits units)
        {
            switch (units)
            {
                case AreaUnits.FeetSquared:
                    return "ft\xB2";
                case AreaUnits.InchesSquared:
                    return "in\xB2";
                case AreaUnits.KilometersSquared:
                    return "km\xB2";
                case AreaUnits.MetersSquared:
                    return "m\xB2";
                case AreaUnits.MilesSquared:
                    return "mi\xB2";
                case AreaUnits.MillimetersSquared:
                    return "mm\xB2";
                default:
                    return String.Empty;
            }
		}
		
		/// <summary>
		/// Input is lower-cased and trimmed, so " FT " gives Feet; any unmatched text gives
		/// Undefined, and a null string throws on ToLower.
		/// </summary>
		public static LengthUnits GetLengthUnits(string units)
		{
			var u = units.ToLower().Trim();
			if (u.Equals("ft"))
				return LengthUnits.Feet;
			else if (u.Equals("in"))
				return LengthUnits.Inches;
			else if (u.Equals("km"))
				return LengthUnits.Kilometers;
			else if ( u.Equals("m") )
				return LengthUnits.Meters;
			else if ( u.Equals("mi") )
				return LengthUnits.Miles;
			else if ( u.Equals("mm") )
				return LengthUnits.Millimeters;
			else
				return LengthUnits.Undefined;
		}

        public static string FormatStation(double distance, LengthUnits units)
        {
            string f = "";
            switch (units)
            {
                case LengthUnits.Feet:
                    distance = Math.Round(distance, 0);
					// The distance is rounded to whole feet, with hundreds before the plus sign
					// and the remainder after it: 1234.4 gives "12+34", -1234 gives "-12+34", and
					// 50 gives "00+50".
					f = string.Format("{2}{0:#00}+{1:00}", Math.Abs((int)distance / 100), Math.Abs(distance % 100), distance >= 0 ? "" : "-");
                    break;

                case LengthUnits.Meters:
                    // The plus sign is a literal inside the custom numeric format, so 1234.5 gives
                    // "01+234.5", with three digits after the plus sign.
                    f = string.Format("{0:#00+000.0}", distance);
                    break;

                default:
                    // N2 uses the current culture, so 1234.567 gives "1,234.57" under an English
                    // culture.
                    f = string.Format("{0:N2}", distance);
                    break;
            }

            return f;
        }

        /// <summary>
        /// English and Metric mirror the Feet and Meters cases of the LengthUnits overload;
        /// MileMarker, Distance, None and MilesPlus all fall to the N2 format.
        /// </summary>
        public static string FormatStation(double distance, StationUnits units)
        {
            string f = "";
            switch (units)
            {
                case StationUnits.English:
                    distance = Math.Round(distance, 0);
                    f = string.Format("{2}{0:#00}+{1:00}", Math.Abs((int)distance / 100), Math.Abs(distance % 100), distance >= 0 ? "" : "-");
                    break;

                case StationUnits.Metric:
                    f = string.Format("{0:#00+000.0}", distance);
                    break;

                default:
                    f = string.Format("{0:N2}", distance);
                    break;
            }

            return f;
        }
    }
}
