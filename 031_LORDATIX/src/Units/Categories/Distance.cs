using System;


//= NAMESPACE ==================================================================

namespace LORDATIX.Units.Categories
{
	/// <summary>
	/// Summary description for Distance.
	/// </summary>
	public sealed class Distance : UnitCategory
	{
		#region ( Constructors )

		/// <summary> Base constructor only; registration will be done by <see cref="UnitCategoryLibrary.AddCategory"/> automatically.
		/// </summary>
		internal Distance() : base(eUnitCategory.Distance, "Distance")
		{
		}
		#endregion

		#region ( Constants    )

		/// <summary>
		/// Constant used to calculate unit conversion.
		/// Convert from Inches to Centimeters.
		/// </summary>
		/// <remarks>
		/// This constant is defined by BS 350<br/>
		/// 1in	= 25.4 mm = 2.54 cm<br/>
		/// The statement implies a length of 1200/3937 metres
		/// although very recently (1975) the U.K. adopted the metric system and now usually considers
		/// the inch to be 1⁄2.54 = 0.3937 centimetres exactly (rather than 39.37x10-8metre).
		///
		/// For all conversions made to Inches
		/// Mils = Inches/1000
		/// </remarks>
		internal const double InchesToCentimeters = 2.54;

		/// <summary>
		/// Constant used to calculate unit conversion.
		/// Convert from Inches to Feet
		/// </summary>
		const double InchesToFeet = 1/12.0;

		/// <summary>
		/// Constant used to calculate unit conversion.
		/// Convert from Inches to Miles
		/// </summary>
		const double InchesToMiles = 1.0/(12.0 * 5280.0);

		/// <summary>
		/// Constant used to calculate unit conversion.
		/// Convert from Inches to Kilometers
		/// </summary>
		const double InchesToKilometers = 2.54E-05;

		/// <summary>
		/// Constant used to calculate unit conversion.
		/// Convert from Inches to USFeet
		/// 1 US Survey Foot = 1200 / 3937 meters
		/// </summary>
		const double InchesToUsFoot = 0.08333316666666667;

		/// <summary>
		/// Constant used to calculate unit conversion.
		/// Convert from Feet to Inches
		/// </summary>
		const double cFTtoIn = 12.0;

		/// <summary>
		/// Constant used to calculate unit conversion.
		/// Convert from Feet to Centimeter
		/// </summary>
		const double FeetToCentimeters = 30.48;

		/// <summary>
		/// Constant used to calculate unit conversion.
		/// Convert from Feet to Miles
		/// </summary>
		const double FeetToMiles = 1.00/(5280.0);

		/// <summary>
		/// Constant used to calculate unit conversion.
		/// Convert from Feet to Millimeters
		/// </summary>
		const double FeetToMillimeters = 304.8;

		/// <summary>
		/// Constant used to calculate unit conversion.
		/// Convert from Feet to Kilometers
		/// </summary>
		const double FeetToKilometers = 0.00030480000000000004;

		/// <summary>
		/// Constant used to calculate unit conversion.
		/// Convert from Feet to Miles
		/// </summary>
		const double cFeetToMiles = 1.00 / (5280.0);

		/// <summary>
		/// Constant used to calculate unit conversion.
		/// Convert from Feet to Meters
		/// 1 ft = 0.3048 meters
		/// </summary>
		internal const double cFTtoM = 0.3048;

		/// <summary>
		/// Constant used to calculate unit conversion.
		/// Convert from Meters To Foot
		/// </summary>
		internal const double MeterToFoot = 3.280839895013123;

		/// <summary>
		/// Constant used to calculate unit conversion.
		/// Convert from MilliMeter To Foot
		/// </summary>
		const double MMtoFT = 0.0032808398950131233;

		/// <summary>
		/// Constant used to calculate unit conversion.
		/// Convert from MilliMeter To Miles
		/// </summary>
		const double MMtoMiles = 6.21371192237334E-07;

		/// <summary>
		/// Constant used to calculate unit conversion.
		/// Convert from USFeet to Centimeter
		/// </summary>
		const double UsFootToCentimeter = 30.480060960121918;

		/// <summary>
		/// Constant used to calculate unit conversion.
		/// Convert from USFeet to Feet
		/// </summary>
		const double UsFootToFoot = 1.000002000004;

		/// <summary>
		/// Constant used to calculate unit conversion.
		/// Convert from USFeet to Inches
		/// </summary>
		const double UsFootToInch = 12.000024000048;

		/// <summary>
		/// Constant used to calculate unit conversion.
		/// Convert from USFeet to Miles
		/// </summary>
		const double UsFootToMiles = 0.00018939431818257576;

		/// <summary>
		/// Constant used to calculate unit conversion.
		/// Convert from USFeet to Meters
		/// 1 Us ft = 1200 / 3937 meters
		/// </summary>
		const double UsFootToMeters = 0.3048006096012192;

		/// <summary>
		/// Constant used to calculate unit conversion.
		/// Convert from USFeet to Millimeter
		/// </summary>
		const double UsFootToMillimeter = 304.8006096012192;

		/// <summary>
		/// Constant used to calculate unit conversion.
		/// Convert from Meters to USFeet
		/// </summary>
		const double MeterToUsFoot = 3.2808333333333333;

		/// <summary>
		/// Constant used to calculate unit conversion.
		/// Convert from Feet to USFeet
		/// </summary>
		const double FootToUsFoot = 0.999998;

		/// <summary>
		/// Constant used to calculate unit conversion.
		/// Convert Inches to Meters
		/// 1 in = 25.4 mm = 2.54 cm
		/// </summary>
		internal const double INtoM = 0.0254;

		/// <summary>
		/// Constant used to calculate unit conversion.
		/// Convert Meters to Inches
		/// </summary>
		internal const double MtoIn = 39.37007874015748;

		/// <summary>
		/// Constant used to calculate unit conversion.
		/// Convert Inches to Milimeters.
		/// </summary>
		const double cINtoMM = 25.4;

		/// <summary>
		/// Constant used to calculate unit conversion.
		/// Convert from Centimeter to Feet.
		/// </summary>
		const double CentimeterToFoot = 0.03280839895013123;

		/// <summary>
		/// Constant used to calculate unit conversion.
		/// Convert from Centimeter to Inch.
		/// </summary>
		const double CentimeterToInch = 0.39370078740157477;

		/// <summary>
		/// Constant used to calculate unit conversion.
		/// Convert from Centimeter to Kilometer.
		/// </summary>
		const double CentimeterToKilometer = 1.00/(100.0 * 1000.0);

		/// <summary>
		/// Constant used to calculate unit conversion.
		/// Convert from Centimeter to Meter.
		/// </summary>
		const double CentimeterToMeter = 1.00 / 100.0;

		/// <summary>
		/// Constant used to calculate unit conversion.
		/// Convert from Centimeter to Miles.
		/// </summary>
		const double CentimeterToMile = 6.213711922373339E-06;

		/// <summary>
		/// Constant used to calculate unit conversion.
		/// Convert from Centimeter to Milimeters.
		/// </summary>
		const double CentimeterToMillimeter = 10.0;

		/// <summary>
		/// Constant used to calculate unit conversion.
		/// Convert from Centimeters to USFeet
		/// </summary>
		const double CentimeterToUsFoot = 0.032808333333333335;

		/// <summary>
		/// Constant used to calculate unit conversion.
		/// Convert from Mils to Inches
		/// </summary>
		const double cMilsToIn = 1/1000.0;

		/// <summary>
		/// Constant used to calculate unit conversion.
		/// Convert from Inches to Mils
		/// </summary>
		const double cInToMils = 1000;

		/// <summary>
		/// Constant used to calculate unit conversion.
		/// Convert from Meters to Centimeters.
		/// </summary>
		const double MetersToCentimeters = 100.00;

		/// <summary>
		/// Constant used to calculate unit conversion.
		/// Convert from Kilometers to Centimeters.
		/// </summary>
		const double KilometerToCentimeter = 1000.0 * 100.0;

		/// <summary>
		/// Constant used to calculate unit conversion.
		/// Convert from Kilometer To Inch
		/// </summary>
		const double KilometerToInch = 39370.07874015748;

		/// <summary>
		/// Constant used to calculate unit conversion.
		/// Convert from Kilometer To Foot
		/// </summary>
		internal const double KilometerToFeet = 3280.839895013123;

		/// <summary>
		/// Constant used to calculate unit conversion.
		/// Convert from Kilometer to Meter
		/// </summary>
		internal const double KilometerToMeter = 1000.0;

		/// <summary>
		/// Constant used to calculate unit conversion.
		/// Convert from Kilometer to Mile
		/// </summary>
		internal const double KilometerToMile = 0.621371192237334;

		/// <summary>
		/// Constant used to calculate unit conversion.
		/// Convert from Kilometer To MilliMeter
		/// </summary>
		const double KilometerToMillimeter = 1000.0 * 1000.0;

		/// <summary>
		/// Constant used to calculate unit conversion.
		/// Convert from
		/// MM to M
		/// </summary>
		internal const double MMtoM = 1.00/(1000.0);

		/// <summary>
		/// Constant used to calculate unit conversion.
		/// Convert from MilliMeters to Kilometers
		/// </summary>
		const double MMtoKM = 1/(1000.0 * 1000.0);

		/// <summary>
		/// Constant used to calculate unit conversion.
		/// Convert from MillimetersToCentimeters
		/// </summary>
		const double MillimetersToCentimeters = 0.1;

		internal const double MillimetersToInches = 0.03937007874015748;

		/// <summary>
		/// Constant used to calculate unit conversion.
		/// Converts MilliMeters to USFoot.
		/// </summary>
		const double MillimetersToUsFoot = 0.0032808333333333335;

		/// <summary>
		/// Constant used to calculate unit conversion.
		/// Converts Meters to MilliMeters.
		/// </summary>
		internal const double MetersToMillimeters = 1000.00;

		/// <summary>
		/// Constant used to calculate unit conversion.
		/// Converts Meters to KiloMeters
		/// </summary>
		internal const double MetersToKilometers = 1.00/1000;

		/// <summary>
		/// Constant used to calculate unit conversion.
		/// convert M to Miles
		/// </summary>
		internal const double MtoMiles = 0.0006213711922373339;

		/// <summary>
		/// Constant used to calculate unit conversion.
		/// Convert from miles to centimeters
		/// </summary>
		const double MileToCentimeter = 160934.4;

		/// <summary>
		/// Constant used to calculate unit conversion.
		/// Convert from miles to inches.
		/// </summary>
		internal const double MilesToInches = (12.0 * 5280.0);

		/// <summary>
		/// Constant used to calculate unit conversion.
		/// convert from Miles to Meters
		/// </summary>
		internal const double MilesToMeters = 1609.344;

		/// <summary>
		/// Constant used to calculate unit conversion.
		/// Convert from Miles to KM
		/// </summary>
		internal const double MilesToKM = 1.609344;

		/// <summary>
		/// Constant used to calculate unit conversion.
		/// Convert from Miles To MilliMeters
		/// </summary>
		const double MilesToMillimeters = 1609344.0;

		/// <summary>
		/// Constant used to calculate unit conversion.
		/// converts Miles to feet.
		/// </summary>
		const double cMilesToFeet = (12.00 * 5280.0)/12.00;

		/// <summary>
		/// Constant used to calculate unit conversion.
		/// Convert from Meters to Microns.
		/// </summary>
		const double MetersToMicrons = 1000.0 * 1000.0;

		/// <summary>
		/// Constant used to calculate unit conversion.
		/// Convert from Feet to Microns.
		/// </summary>
		const double FeetToMicrons = 304800.0;

		/// <summary>
		/// Constant used to calculate unit conversion.
		/// Convert from Meters to Mils.
		/// </summary>
		const double MetersToMils = 39370.07874015748;

		/// <summary>
		/// Constant used to calculate unit conversion.
		/// Convert from Feet to Mils.
		/// </summary>
		const double FeetToMils = 12.0 * 1000.0;

		/// <summary>
		/// Constant used to calculate unit conversion.
		/// Convert from USFeet to Microns.
		/// </summary>
		const double UsFootToMicrons = 304800.6096012192;

		/// <summary>
		/// Constant used to calculate unit conversion.
		/// Convert from USFeet to Mils.
		/// </summary>
		const double UsFootToMils = 12000.024000048;

		/// <summary>
		/// Constant used to calculate unit conversion.
		/// Convert from Inches to Microns.
		/// </summary>
		const double InchesToMicrons = 25400.0;

		#endregion

		#region ( Overrides    )

		/// <summary>
		/// Calculates the scale factor that must be applied to convert a value
		/// from <paramref name="aiOldUnit"/> to <paramref name="aiNewUnit"/>.
		/// </summary>
		/// 	<param name="aiOldUnit">The old unit.</param>
		/// 	<param name="aiNewUnit">The new unit.</param>
		/// <returns>
		/// The scale factor or 0, if this category does not define the
		/// conversion from <paramref name="aiOldUnit"/> to <paramref name="aiNewUnit"/>.
		/// </returns>
		protected override double CalculateScaleFactorDouble( eUnit aiOldUnit, eUnit aiNewUnit )
		{
			// Zero is the marker for an undefined pair. This includes same-unit pairs such as Feet
			// to Feet, which appear in no branch, so callers get 0 rather than 1.
			double lfScaleFactor = 0;

			// Each branch tests one ordered (old, new) pair and no pair repeats, so branch order
			// does not change the result. Undefined pairs are only reachable through this chain,
			// so adding a unit means adding both directions as separate branches.
			if ( aiOldUnit == eUnit.Feet && aiNewUnit == eUnit.Meters )
			{
				// 10 ft × 0.3048 = 3.048 m. This is the international foot; US survey feet use the
				// USFeet branches.
				lfScaleFactor = Distance.cFTtoM;
			}
			else if ( aiOldUnit == eUnit.Feet && aiNewUnit == eUnit.Centimeters )
			{
				lfScaleFactor = Distance.FeetToCentimeters;
			}
			else if(aiOldUnit == eUnit.Feet && aiNewUnit == eUnit.Kilometers)
			{
				lfScaleFactor = Distance.FeetToKilometers;
			}
			else if(aiOldUnit == eUnit.Feet && aiNewUnit == eUnit.Millimeters)
			{
				lfScaleFactor = Distance.FeetToMillimeters;
			}
			else if ( aiOldUnit == eUnit.Miles && aiNewUnit == eUnit.Centimeters )
			{
				lfScaleFactor = Distance.MileToCentimeter;
			}
			else if ( aiOldUnit == eUnit.Miles && aiNewUnit == eUnit.Feet )
			{
				// (12 × 5280) / 12 evaluates to exactly 5280 ft per mile.
				lfScaleFactor = Distance.cMilesToFeet;
			}
			else if ( aiOldUnit == eUnit.Miles && aiNewUnit == eUnit.Inches )
			{
				// 12 × 5280 = 63360 inches per mile.
				lfScaleFactor = Distance.MilesToInches;
			}
			else if ( aiOldUnit == eUnit.Miles && aiNewUnit == eUnit.Meters )
			{
				lfScaleFactor = Distance.MilesToMeters;
			}
			else if(aiOldUnit == eUnit.Miles && aiNewUnit == eUnit.Kilometers )
			{
				lfScaleFactor = Distance.MilesToKM;
			}
			else if(aiOldUnit == eUnit.Miles && aiNewUnit == eUnit.Millimeters)
			{
				lfScaleFactor = Distance.MilesToMillimeters;
			}
			else if ( aiOldUnit == eUnit.Meters && aiNewUnit == eUnit.Feet)
			{
				lfScaleFactor = Distance.MeterToFoot;
			}
			else if ( aiOldUnit == eUnit.Meters && aiNewUnit == eUnit.Miles)
			{
				// The value matches 1 / 1609.344, so 1000 m gives about 0.6214 miles.
				lfScaleFactor = Distance.MtoMiles;
			}
			else if ( aiOldUnit == eUnit.Meters && aiNewUnit == eUnit.Kilometers)
			{
				lfScaleFactor = Distance.MetersToKilometers;
			}
			else if ( aiOldUnit == eUnit.Meters && aiNewUnit == eUnit.Centimeters)
			{
				lfScaleFactor = Distance.MetersToCentimeters;
			}
			else if ( aiOldUnit == eUnit.USFeet && aiNewUnit == eUnit.Centimeters)
			{
				// 1 US survey foot is 1200 / 3937 m. × 100 gives 30.48006096… cm, slightly longer
				// than the international 30.48 cm.
				lfScaleFactor = Distance.UsFootToCentimeter;
			}
			else if ( aiOldUnit == eUnit.USFeet && aiNewUnit == eUnit.Meters)
			{
				lfScaleFactor = Distance.UsFootToMeters;
			}
			else if ( aiOldUnit == eUnit.USFeet && aiNewUnit == eUnit.Miles)
			{
				lfScaleFactor = Distance.UsFootToMiles;
			}
			else if ( aiOldUnit == eUnit.Meters && aiNewUnit == eUnit.USFeet)
			{
				// 3937 / 1200 = 3.2808333…, the inverse of UsFootToMeters.
				lfScaleFactor = Distance.MeterToUsFoot;
			}
			else if ( aiOldUnit == eUnit.Inches && aiNewUnit == eUnit.Meters)
			{
				lfScaleFactor = Distance.INtoM;
			}
			else if(aiOldUnit == eUnit.Inches && aiNewUnit == eUnit.Kilometers )
			{
				lfScaleFactor = Distance.InchesToKilometers;
			}
			else if ( aiOldUnit == eUnit.Meters && aiNewUnit == eUnit.Inches)
			{
				lfScaleFactor = Distance.MtoIn;
			}
			else if(aiOldUnit == eUnit.Inches && aiNewUnit == eUnit.Millimeters)
			{
				lfScaleFactor = Distance.cINtoMM;
			}
			else if(aiOldUnit == eUnit.Millimeters && aiNewUnit == eUnit.Centimeters)
			{
				lfScaleFactor = Distance.MillimetersToCentimeters;
			}
			else if(aiOldUnit == eUnit.Millimeters && aiNewUnit == eUnit.Inches)
			{
				// 1 / 25.4 = 0.0393700787…, so 25.4 mm gives 1 in.
				lfScaleFactor = Distance.MillimetersToInches;
			}
			else if(aiOldUnit == eUnit.Millimeters && aiNewUnit == eUnit.Feet)
			{
				lfScaleFactor = Distance.MMtoFT;
			}
			else if(aiOldUnit == eUnit.Millimeters && aiNewUnit == eUnit.Miles)
			{
				lfScaleFactor = Distance.MMtoMiles;
			}
			else if(aiOldUnit == eUnit.Millimeters && aiNewUnit == eUnit.Meters)
			{
				lfScaleFactor = Distance.MMtoM;
			}
			else if(aiOldUnit == eUnit.Millimeters && aiNewUnit == eUnit.Kilometers)
			{
				lfScaleFactor = Distance.MMtoKM;
			}
			else if(aiOldUnit == eUnit.Millimeters && aiNewUnit == eUnit.USFeet)
			{
				lfScaleFactor = Distance.MillimetersToUsFoot;
			}
			else if(aiOldUnit == eUnit.Feet && aiNewUnit == eUnit.Inches)
			{
				lfScaleFactor = Distance.cFTtoIn;
			}
			else if(aiOldUnit == eUnit.Feet && aiNewUnit == eUnit.Miles)
			{
				lfScaleFactor = Distance.cFeetToMiles;
			}
			else if(aiOldUnit == eUnit.Inches && aiNewUnit == eUnit.Feet)
			{
				lfScaleFactor = Distance.InchesToFeet;
			}
			else if(aiOldUnit == eUnit.Inches && aiNewUnit == eUnit.Miles)
			{
				lfScaleFactor = Distance.InchesToMiles;
			}
			else if(aiOldUnit == eUnit.Inches && aiNewUnit == eUnit.USFeet)
			{
				// 1 / 12 scaled by 0.999998 (foot to US foot) gives 0.0833331666…
				lfScaleFactor = Distance.InchesToUsFoot;
			}
			else if(aiOldUnit == eUnit.Mils && aiNewUnit == eUnit.Inches)
			{
				// A mil is a thousandth of an inch, so 250 mils = 0.25 in.
				lfScaleFactor = Distance.cMilsToIn;
			}
			else if(aiOldUnit == eUnit.Inches && aiNewUnit == eUnit.Mils)
			{
				lfScaleFactor = Distance.cInToMils;
			}
			else if(aiOldUnit == eUnit.Inches && aiNewUnit == eUnit.Centimeters)
			{
				lfScaleFactor = Distance.InchesToCentimeters;
			}
			else if(aiOldUnit == eUnit.Centimeters && aiNewUnit == eUnit.Feet)
			{
				lfScaleFactor = Distance.CentimeterToFoot;
			}
			else if(aiOldUnit == eUnit.Centimeters && aiNewUnit == eUnit.Inches)
			{
				lfScaleFactor = Distance.CentimeterToInch;
			}
			else if(aiOldUnit == eUnit.Centimeters && aiNewUnit == eUnit.Kilometers)
			{
				lfScaleFactor = Distance.CentimeterToKilometer;
			}
			else if(aiOldUnit == eUnit.Centimeters && aiNewUnit == eUnit.Meters)
			{
				lfScaleFactor = Distance.CentimeterToMeter;
			}
			else if(aiOldUnit == eUnit.Centimeters && aiNewUnit == eUnit.Miles)
			{
				lfScaleFactor = Distance.CentimeterToMile;
			}
			else if(aiOldUnit == eUnit.Centimeters && aiNewUnit == eUnit.Millimeters)
			{
				lfScaleFactor = Distance.CentimeterToMillimeter;
			}
			else if(aiOldUnit == eUnit.Centimeters && aiNewUnit == eUnit.USFeet)
			{
				lfScaleFactor = Distance.CentimeterToUsFoot;
			}
			else if(aiOldUnit == eUnit.Kilometers && aiNewUnit == eUnit.Centimeters)
			{
				lfScaleFactor = Distance.KilometerToCentimeter;
			}
			else if(aiOldUnit == eUnit.Kilometers && aiNewUnit == eUnit.Inches)
			{
				lfScaleFactor = Distance.KilometerToInch;
			}
			else if(aiOldUnit == eUnit.Kilometers && aiNewUnit == eUnit.Meters)
			{
				lfScaleFactor = Distance.KilometerToMeter;
			}
			else if(aiOldUnit == eUnit.Kilometers && aiNewUnit == eUnit.Millimeters)
			{
				lfScaleFactor = Distance.KilometerToMillimeter;
			}
			else if(aiOldUnit == eUnit.Kilometers && aiNewUnit == eUnit.Miles)
			{
				lfScaleFactor = Distance.KilometerToMile;
			}
			else if(aiOldUnit == eUnit.Kilometers && aiNewUnit == eUnit.Feet)
			{
				lfScaleFactor = Distance.KilometerToFeet;
			}
			else if(aiOldUnit == eUnit.Meters && aiNewUnit == eUnit.Millimeters)
			{
				lfScaleFactor = Distance.MetersToMillimeters;
			}
			else if(aiOldUnit == eUnit.Feet && aiNewUnit == eUnit.USFeet)
			{
				// 0.3048 × 3937 / 1200 = 0.999998 exactly. One international foot is slightly
				// shorter than one US survey foot.
				lfScaleFactor = Distance.FootToUsFoot;
			}
			else if(aiOldUnit == eUnit.USFeet && aiNewUnit == eUnit.Feet)
			{
				// 1 / 0.999998 = 1.000002000004. This pairs with the Feet to USFeet branch so a
				// round trip returns the same value within double precision.
				lfScaleFactor = Distance.UsFootToFoot;
			}
			else if(aiOldUnit == eUnit.USFeet && aiNewUnit == eUnit.Inches)
			{
				lfScaleFactor = Distance.UsFootToInch;
			}
			else if(aiOldUnit == eUnit.USFeet && aiNewUnit == eUnit.Millimeters)
			{
				// 1200 / 3937 × 1000 = 304.8006096… mm.
				lfScaleFactor = Distance.UsFootToMillimeter;
			}
			else if(aiOldUnit == eUnit.Meters && aiNewUnit == eUnit.Micron)
			{
				lfScaleFactor = Distance.MetersToMicrons;
			}
			else if(aiOldUnit == eUnit.Feet && aiNewUnit == eUnit.Micron)
			{
				lfScaleFactor = Distance.FeetToMicrons;
			}
			else if(aiOldUnit == eUnit.Meters && aiNewUnit == eUnit.Mils)
			{
				lfScaleFactor = Distance.MetersToMils;
			}
			else if(aiOldUnit == eUnit.Feet && aiNewUnit == eUnit.Mils)
			{
				lfScaleFactor = Distance.FeetToMils;
			}
			else if(aiOldUnit == eUnit.USFeet && aiNewUnit == eUnit.Micron)
			{
				lfScaleFactor = Distance.UsFootToMicrons;
			}
			else if(aiOldUnit == eUnit.USFeet && aiNewUnit == eUnit.Mils)
			{
				lfScaleFactor = Distance.UsFootToMils;
			}
			else if(aiOldUnit == eUnit.Inches && aiNewUnit == eUnit.Micron)
			{
				lfScaleFactor = Distance.InchesToMicrons;
			}

			// Return scale factor
			return lfScaleFactor;

		} // End CalculateScaleFactor
		//////////////////////////////////////////////////////////////////////////

		protected override float CalculateScaleFactorSingle(eUnit aiOldUnit, eUnit aiNewUnit)
		{
			// Convert our double result to a float
			return (float)this.CalculateScaleFactorDouble(aiOldUnit, aiNewUnit);

		} // End method CalculateScaleFactorSingle

		#endregion ( Overrides )
	} // End class Distance
} // End namespace Units.Categories
