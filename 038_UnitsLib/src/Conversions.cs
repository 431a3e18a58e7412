/*
 * Holds unit conversion factors as static readonly doubles, many of them paired with a reciprocal
 * derived from the other, plus two linear IRI-to-NAASRA formulas. UnitConverter reads
 * FEET_TO_INCHES, FEET_TO_MILLIMETERS, INCHES_TO_MILLIMETERS and
 * METERS_PER_KILOMETER_TO_INCHES_PER_MILE from here. Its length, speed and area factors come from
 * its own meters ratios instead, so changing a length or speed value here does not change what
 * UnitConverter returns.
 */
namespace UnitsLib
{
	public static class Conversions
	{
		public static readonly double KILOMETERS_TO_FEET = 3280.8399; // From Wikipedia
		/// <summary>
		/// Static field initializers run in textual order, so each derived reciprocal must stay
		/// below its source field; moved above it, the source would still read 0 and the reciprocal
		/// would become infinity.
		/// </summary>
		public static readonly double FEET_TO_KILOMETERS = 1 / KILOMETERS_TO_FEET;
		public static readonly double MILES_TO_METERS = 1609.34;
		public static readonly double MILES_TO_KILOMETERS = 1.60934;
		public static readonly double MILES_TO_FEET = 5280.0;
		public static readonly double FEET_TO_MILES = 1 / MILES_TO_FEET;
		public static readonly double METERS_TO_MILES = 1.0 / MILES_TO_METERS;
		public static readonly double KILOMETERS_TO_MILES = 1 / MILES_TO_KILOMETERS;
		public static readonly double FEET_TO_METERS = 0.3048;
		public static readonly double METERS_TO_FEET = 1 / FEET_TO_METERS;
		public static readonly double MPH_TO_KPH = 1.609344; // From Wikipedia
		public static readonly double KPH_TO_MPH = 1 / MPH_TO_KPH;
		public static readonly double INCHES_TO_METERS = 0.0254;
		public static readonly double METERS_TO_INCHES = 1 / INCHES_TO_METERS;
		public static readonly double INCHES_TO_CENTIMETERS = 2.54;
		public static readonly double CENTIMETERS_TO_INCHES = 1 / INCHES_TO_CENTIMETERS;
		public static readonly double INCHES_TO_MILLIMETERS = 25.4;
		public static readonly double MILLIMETERS_TO_INCHES = 1 / INCHES_TO_MILLIMETERS;
		public static readonly double METERS_TO_MILLIMETERS = 1000;
		public static readonly double MILLIMETERS_TO_METERS = 1 / METERS_TO_MILLIMETERS;
		public static readonly double FEET_TO_MILLIMETERS = 304.8;
		public static readonly double MILLIMETERS_TO_FEET = 1 / FEET_TO_MILLIMETERS;
		public static readonly double MPH_TO_FPS = 1.4666666666666666; // From Wikipedia
		public static readonly double FPS_TO_MPH = 1 / MPH_TO_FPS;
		public static readonly double FPS_TO_KPH = 1.09728; // From Wikipedia
		public static readonly double MPH_TO_INCHES_PER_SECOND = 17.6;
		public static readonly double KPH_TO_FPS = 1 / FPS_TO_KPH;
		public static readonly double MPH_TO_KNOTS = 0.8689762419006479;
		/// <summary>
		/// This is the reciprocal of a literal rather than of another field, so it does not follow
		/// from KNOTS_TO_MPH or MPH_TO_FPS and must be edited on its own.
		/// </summary>
		public static readonly double KNOTS_TO_FPS = 1/0.59248380;
		public static readonly double KNOTS_TO_MPH = 1.150779;

		public static readonly double MILES_PER_HOUR_TO_FT_PER_MIN = 88;
		public static readonly double MILES_PER_HOUR_TO_M_PER_SEC = 0.4470400016096301;
		public static readonly double MILES_PER_HOUR_TO_M_PER_MIN = 26.8224;
		public static readonly double MILES_PER_HOUR_TO_CM_PER_SEC = 44.704;
		public static readonly double MILES_PER_HOUR_TO_MM_PER_SEC = 447.04;
		public static readonly double KPH_TO_MM_PER_SEC = 277.7777777777778;
		public static readonly double METERS_PER_SEC_TO_MPH = 2.2369362920544025;

		/// <summary>
		/// This equals 1/63.36, the reciprocal of the next field, but both are written as separate
		/// literals and must be kept in step by hand.
		/// </summary>
		public static readonly double INCHES_PER_MILE_TO_METERS_PER_KILOMETER = 0.015782828282828284;
		public static readonly double METERS_PER_KILOMETER_TO_INCHES_PER_MILE = 63.36;

		public static double IriEnglishToNAASRA(double InchesPerMile)
		{
            // Converts inches per mile to meters per kilometer first, then applies the same line
            // as the metric version; 63.36 in/mi becomes 1 m/km and gives 26.49 - 1.27 = 25.22.
            return 26.49 * (InchesPerMile * INCHES_PER_MILE_TO_METERS_PER_KILOMETER) - 1.27;
		}
		public static double IriMetricToNAASRA(double MetersPerKm)
		{
            return 26.49 * MetersPerKm - 1.27;
		}

		public static readonly double FEET_TO_INCHES = 12;

		public static readonly double KILOMETERS_TO_METERS = 1000;

        #region Acceleration Conversion Variables
        /// <summary>
        /// These three fields express one g in different units; the two fields below them are
        /// reciprocals computed at class initialization.
        /// </summary>
        public static readonly double G_TO_INCHES_PER_SECOND_SQ = 386.088583;
        public static readonly double G_TO_METERS_PER_SECOND_SQ = 9.80665;
        public static readonly double G_TO_FEET_PER_SECOND_SQ = 32.17405;
        public static readonly double METERS_PER_SECOND_SQ_TO_G = 1 / G_TO_METERS_PER_SECOND_SQ;
        public static readonly double INCHES_PER_SECOND_SQ_TO_G = 1 / G_TO_INCHES_PER_SECOND_SQ;
        #endregion
    }
}
