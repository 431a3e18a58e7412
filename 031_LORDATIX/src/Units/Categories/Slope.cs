using System;


namespace LORDATIX.Units.Categories
{
	/// <summary>
	/// Summary description for Slope.
	/// </summary>
	public sealed class Slope : UnitCategory
	{
		#region ( Constructors )
		/// <summary> Base constructor only; registration will be done by <see cref="UnitCategoryLibrary.AddCategory"/> automatically.
		/// </summary>
		internal Slope() : base(eUnitCategory.Slope, "Slope")
		{
		}
		#endregion
		#region ( Constants    )
		/// <summary>
		/// Constant used in scale factor generation.
		/// </summary>
		/// <remarks>
		/// 63360 in = 1 mile.
		/// 1 in = 2.54 cm
		/// 1 in/mile = 0.0254 m / 1.609344 km
		/// </remarks>
		const double InchesPerMileToMetersPerKm = 0.01578282828282828;

		/// <summary>
		/// Constant used in scale factor generation.
		/// </summary>
		const double InchesPerMileToMeterPerMeter = 1.578282828282828E-005;

		/// <summary>
		/// Constant used in scale factor generation.
		/// </summary>
		const double MetersPerKmToInchesPerMile = 63.36000000000001;

		/// <summary>
		/// Constant used in scale factor generation.
		/// </summary>
		const double MetersPerMeterToInchesPerMile = 63360.00000000001;

		/// <summary>
		/// Constant used in scale factor generation.
		/// </summary>
		const double MetersPerMetersToMetersPerKilometer = 1000.00;

		/// <summary>
		/// Constant used in scale factor generation.
		/// </summary>
		const double MetersPerKilometerToMeterPerMeter = 1/1000.0;

		/// <summary>
		/// Constant used in scale factor generation.
		/// </summary>
		const double MetersPerKilometerToMillimetersPerKilometer = 1000.00;

		/// <summary>
		/// Constant used in scale factor generation.
		/// </summary>
		const double MillimetersPerMeterToMillimetersPerKilometer = 1000.00;

		/// <summary>
		/// Constant used in scale factor generation.
		/// </summary>
		const double MillimetersPerKilometerToInchesPerMile = 0.06336;

		// ===========MillimetersPerKilometerToMeterPerKm ---->
		const double MillimetersPerKilometerToMetersPerKilometer = 1/1000.0;
		#endregion
	
		#region ( Overrides )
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
			// mm/m is the same ratio as m/km.
			if(aiOldUnit == eUnit.MillimeterPerMeter) aiOldUnit = eUnit.MetersPerKM;
			if(aiNewUnit == eUnit.MillimeterPerMeter) aiNewUnit = eUnit.MetersPerKM;
			if(aiOldUnit == aiNewUnit) return 1;
			if(aiOldUnit == eUnit.MetersPerKM && aiNewUnit == eUnit.MillimetersPerKilometer)
				return MetersPerKilometerToMillimetersPerKilometer;
			// 1 m/km = 1/1000 m per m, and 1 m per m = 63360 in per mile. So 1 m/km = 63.36
			// in/mile.
			if(aiOldUnit == eUnit.MetersPerKM && aiNewUnit == eUnit.InchesPerMile)
				return MetersPerKmToInchesPerMile;
			if(aiOldUnit == eUnit.MeterPerMeter && aiNewUnit == eUnit.InchesPerMile)
				return MetersPerMeterToInchesPerMile;
			if(aiOldUnit == eUnit.MeterPerMeter && aiNewUnit == eUnit.MetersPerKM)
				return MetersPerMetersToMetersPerKilometer;
			if(aiOldUnit == eUnit.MetersPerKM && aiNewUnit == eUnit.MeterPerMeter)
				return MetersPerKilometerToMeterPerMeter;
			if(aiOldUnit == eUnit.InchesPerMile && aiNewUnit == eUnit.MeterPerMeter)
				return InchesPerMileToMeterPerMeter;
			// 1 / 63.36 = 0.0157828…, so 63.36 in/mile gives 1 m/km.
			if(aiOldUnit == eUnit.InchesPerMile && aiNewUnit == eUnit.MetersPerKM)
				return InchesPerMileToMetersPerKm;
			if(aiOldUnit == eUnit.MillimeterPerMeter && aiNewUnit == eUnit.MillimetersPerKilometer)
				return MillimetersPerMeterToMillimetersPerKilometer;
			// 1 mm/km = 0.001 m/km, and 0.001 × 63.36 = 0.06336 in/mile.
			if(aiOldUnit == eUnit.MillimetersPerKilometer && aiNewUnit == eUnit.InchesPerMile)
				return MillimetersPerKilometerToInchesPerMile;

			// === MillimetersPerKilometer to MetersPerKilometer -->
			if(aiOldUnit == eUnit.MillimetersPerKilometer && aiNewUnit == eUnit.MetersPerKM)
				return MillimetersPerKilometerToMetersPerKilometer; 
			// === end MillimetersPerKilometer to MetersPerKilometer -->

			return 0;
		} // End CalculateScaleFactor
		//////////////////////////////////////////////////////////////////////////

		protected override float CalculateScaleFactorSingle(eUnit aiOldUnit, eUnit aiNewUnit)
		{
			// Convert our double result to a float
			return Convert.ToSingle(this.CalculateScaleFactorDouble(aiOldUnit, aiNewUnit));

		} // End method CalculateScaleFactorSingle
		#endregion ( Overrides )


	} // End class Slope
} // End namespace Units.Categories
