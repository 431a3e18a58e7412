using System;


namespace LORDATIX.Units.Categories
{
	/// <summary>
	/// Summary description for Maturity.
	/// </summary>
	public sealed class Maturity : UnitCategory
	{
		#region		( Constructors )
		/// <summary> Base constructor only; registration will be done by <see cref="UnitCategoryLibrary.AddCategory"/> automatically.
		/// </summary>
		internal Maturity() : base(eUnitCategory.PCCMaturityTempTimeFactor, "PCC Maturity Temp-Time Factor")
		{
		}
		#endregion

		#region		( Constants )
		///<summary>
		/// Conversion from Degk/hr to degF/hr via the conversion:
		/// 1.8 Deg/C per Deg/F
		/// </summary>
		const float cfDeltaCtoF = 1.8f;

		///<summary>
		/// Conversion from DegF/hr to DegK/hr via the conversion:
		/// 1 Deg/C per 1.8 Deg/F
		/// = 0.555556 Deg/C per Deg/F
		/// </summary>
		const float cfDeltaFtoC = 0.5555556f;

		#endregion

		#region		( Overrides )
		//////////////////////////////////////////////////////////////////////////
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
			// The float constant is widened to double, so the result carries float rounding: about
			// 0.55555558, not exactly 5 / 9.
			if ( aiOldUnit == eUnit.DegreeFHours && aiNewUnit == eUnit.DegreeCHours )
			{
				// 18 °F·h × 0.5555556 ≈ 10 °C·h. Only the degree interval is scaled, with no
				// 32-degree offset, because the value is a temperature-time sum.
				return Convert.ToDouble( cfDeltaFtoC );
			}

			if ( aiOldUnit == eUnit.DegreeCHours && aiNewUnit == eUnit.DegreeFHours )
			{
				return Convert.ToDouble( cfDeltaCtoF );
			}

			// Zero marks any other pair, including same-unit pairs.
			return 0;

		} // End Method CalculateScaleFactorDouble
		//////////////////////////////////////////////////////////////////////////

		protected override float CalculateScaleFactorSingle(eUnit aiOldUnit, eUnit aiNewUnit)
		{
			// This repeats the double logic instead of casting it, so the float constants are
			// returned without a double round trip. Keep both overrides in step when adding pairs.
			if( aiOldUnit == eUnit.DegreeFHours && aiNewUnit == eUnit.DegreeCHours )
			{
				return cfDeltaFtoC;
			}
			
			if( aiOldUnit == eUnit.DegreeCHours && aiNewUnit == eUnit.DegreeFHours )
			{
				return cfDeltaCtoF;
			}

			return 0;
		}

		#endregion
	}
}
