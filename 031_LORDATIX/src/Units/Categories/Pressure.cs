using System;


namespace LORDATIX.Units.Categories
{
	/// <summary>
	/// Summary description for UnitsPressure.
	/// </summary>
	public sealed class Pressure : UnitCategory
	{
		#region ( Constructors )

		/// <summary> Base constructor only; registration will be done by <see cref="UnitCategoryLibrary.AddCategory"/> automatically.
		/// </summary>
		internal Pressure() : base(eUnitCategory.Pressure, "Pressure")
		{
		}
		#endregion

		#region ( Constants    )

		/// <summary>
		/// Constant used to calculate unit conversion.
		/// Convert from Pounds per Square Inches to Pascals.
		/// </summary>
		const double PsiToPascal = 6894.757;

		/// <summary>
		/// Constant used to calculate unit conversion.
		/// Convert from Pounds per Square Inches to Kilo Pascals.
		/// </summary>
		const double PsiToKilopascal = 6.894757;

		/// <summary>
		/// Constant used to calculate unit conversion.
		/// Convert from Pounds per Square Inches to Kips per Square Inches
		/// </summary>
		const double PsiToKsi = 1.0 / 1000.0;

		/// <summary>
		/// Constant used to calculate unit conversion.
		/// Convert from Pounds per Square Inch to MegaPascals
		/// </summary>
		internal const double PsiToMegapascal = 0.006894757;

		/// <summary>
		/// Constant used to calculate unit conversion.
		/// convert from Pounds per Square Inches to MegaNewtonPerSquareMeter.
		/// </summary>
		const double PsiToMegaNewtonPerSquareMeter = 0.006894757;

		/// <summary>
		/// Constant used to calculate unit conversion.
		/// Convert from KiloPascals to MegaPascals
		/// </summary>
		const double KilopascalToMegapascal = 1.0 / 1000.0;

		/// <summary>
		/// Constant used to calculate unit conversion.
		/// Convert from KiloPascals to Pounds per Square inches.
		/// </summary>
		const double KilopascalToPsi = 0.1450377438972831;

		/// <summary>
		/// Constant used to calculate unit conversion.
		/// Convert from Ksi to MegaPascals
		/// </summary>
		const double KsiToMegapascal = 6.894757;

		/// <summary>
		/// Constant used to calculate unit conversion.
		/// Convert from Ksi to Pounds per Square Inch.
		/// </summary>
		const double KsiToPsi = 1000.0;

		/// <summary>
		/// Constant used to calculate unit conversion.
		/// Convert from MegaNewtonPerSquareMeter to MegaPascal.
		/// This simply a duble conversion of kpa and mpa.
		/// </summary>
		const double MegaNewtonPerSquareMeterToMegaPascal = 1 * 1;

		/// <summary>
		/// Constant used to calculate unit conversion.
		/// Convert from MegaNewtonPerSquareMeter to Pound per square inch
		/// </summary>
		const double MegaNewtonPerSquareMeterToPsi = 145.0377438972831;

		/// <summary>
		/// Constant used to calculate unit conversion.
		/// Convert from MegaPascals to PSI.
		/// </summary>
		internal const double MegapascalToPsi = 145.0377438972831;

		/// <summary>
		/// Constant used to calculate unit conversion.
		/// Convert from MegaPascals to KiloPascals.
		/// </summary>
		const double MegapascalToKiloPascal = 1.0 * 1000;

		/// <summary>
		/// Constant used to calculate unit conversion.
		/// Convert from MegaPascals to Ksi.
		/// </summary>
		const double MegapascalToKsi = 0.1450377438972831;

		/// <summary>
		/// Constant used to calculate unit conversion.
		/// Conver from MegaPascals To MegaNewtonsPerSQMeter.
		/// </summary>
		const double MegapascalToMegaNewtonPerSquareMeter = 1/(1);

		#endregion

		#region ( Overrides    )

		/// <summary>
		/// This method is used to calculate the scale factor for the conversion
		/// between the two units of the pressure category.
		/// </summary>
		/// <param name="aiOldUnit">Unit of the data property
		/// which is to be converted.</param>
		/// <param name="aiNewUnit">Unit to which the data property value is to be converted</param>
		/// <returns> the scale factor or 0 if
		/// this category does not define the desired conversion.</returns>
		protected override double CalculateScaleFactorDouble(eUnit aiOldUnit, eUnit aiNewUnit)
		{
			// Zero is the marker for an undefined pair, including same-unit pairs. The else branch
			// at the end resets it to the same value.
			double lfScaleFactor = 0;

			//convert from psi to something
			if(aiOldUnit == eUnit.PSI && aiNewUnit == eUnit.KiloPa)
			{
				lfScaleFactor = PsiToKilopascal;
			}
			else if(aiOldUnit == eUnit.PSI && aiNewUnit == eUnit.KSI)
			{
				lfScaleFactor = PsiToKsi;
			}
			else if(aiOldUnit == eUnit.PSI && aiNewUnit == eUnit.Pa)
			{
				// 1 psi = 6894.757 Pa, so 100 psi ≈ 689.48 kPa through the kilopascal branch.
				lfScaleFactor = PsiToPascal;
			}
			else if(aiOldUnit == eUnit.KiloPa && aiNewUnit == eUnit.PSI)
			{
				lfScaleFactor = KilopascalToPsi;
			}
			else if(aiOldUnit == eUnit.PSI && aiNewUnit == eUnit.MegaNewtonPerSQMeters) 
			{
				// A meganewton per square meter equals a megapascal, so this reuses the same
				// 0.006894757 factor as PSI to MegaPa.
				lfScaleFactor = PsiToMegaNewtonPerSquareMeter;
			}

			else if(aiOldUnit == eUnit.PSI && aiNewUnit == eUnit.MegaPa) 
			{
				lfScaleFactor = PsiToMegapascal;
			}
			else if(aiOldUnit == eUnit.MegaPa && aiNewUnit == eUnit.MegaNewtonPerSQMeters)
			{
				// MegaPa and MegaNewtonPerSQMeters are the same quantity, so the factor is 1 in
				// both directions.
				lfScaleFactor = MegapascalToMegaNewtonPerSquareMeter;
			}

			else if(aiOldUnit == eUnit.MegaPa && aiNewUnit == eUnit.PSI)
			{
				lfScaleFactor = MegapascalToPsi;
			}
			else if(aiOldUnit == eUnit.KiloPa && aiNewUnit == eUnit.MegaPa)
			{
				lfScaleFactor = KilopascalToMegapascal  ;
			}
			else if(aiOldUnit == eUnit.MegaPa && aiNewUnit == eUnit.KiloPa)
			{
				lfScaleFactor = MegapascalToKiloPascal  ;
			}
			else if(aiOldUnit == eUnit.KSI && aiNewUnit == eUnit.MegaNewtonPerSQMeters) 
			{
				// This reuses the ksi to megapascal factor, since MN/m² and MPa are equal. 1 ksi =
				// 1000 × 0.006894757 = 6.894757 MPa.
				lfScaleFactor = KsiToMegapascal;
			}

			else if(aiOldUnit == eUnit.KSI && aiNewUnit == eUnit.MegaPa) 
			{
				lfScaleFactor = KsiToMegapascal;
			}

			else if(aiOldUnit == eUnit.KSI && aiNewUnit == eUnit.PSI)
			{
				lfScaleFactor = KsiToPsi;
			}
			else if(aiOldUnit == eUnit.MegaNewtonPerSQMeters && aiNewUnit == eUnit.KSI)
			{
				// This reuses the MPa to ksi factor for the same reason. 1 MPa ≈ 0.14504 ksi.
				lfScaleFactor = MegapascalToKsi;
			}
			else if(aiOldUnit == eUnit.MegaNewtonPerSQMeters && aiNewUnit == eUnit.MegaPa)
			{
				lfScaleFactor = MegaNewtonPerSquareMeterToMegaPascal;
			}
			else if(aiOldUnit == eUnit.MegaNewtonPerSQMeters && aiNewUnit == eUnit.PSI)
			{
				// 1 / 0.006894757 ≈ 145.0377 psi per MN/m².
				lfScaleFactor = MegaNewtonPerSquareMeterToPsi;
			}
			else if(aiOldUnit == eUnit.MegaPa && aiNewUnit == eUnit.KSI)
			{
				// Pairs not listed here, such as Pa to anything or KiloPa to KSI, fall to the else
				// branch and return 0.
				lfScaleFactor = MegapascalToKsi;
			}
			else
				//=========================================
				// Scale factor is 0 meaning it can't be done !
				lfScaleFactor = 0;

			// Return scale factor
			return lfScaleFactor;

		} // End CalculateScaleFactor

		/// <summary>
		/// The cast to float keeps the 0 marker as 0.
		/// </summary>
		protected override float CalculateScaleFactorSingle(eUnit aiOldUnit, eUnit aiNewUnit)
		{
			// Convert our double result to a float
			return (float)this.CalculateScaleFactorDouble(aiOldUnit, aiNewUnit);

		} // End method CalculateScaleFactorSingle

		#endregion
	} // End class Pressure
} // End namespace Units.Categories
