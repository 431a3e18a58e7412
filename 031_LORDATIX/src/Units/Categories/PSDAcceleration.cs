using System;

namespace LORDATIX.Units.Categories
{
	/// <summary>
	/// Summary description for PSDAcceleration.
	/// </summary>
	public sealed class PSDAcceleration:UnitCategory
	{

		#region ( Constructors )
		/// <summary> Base constructor only; registration will be done by <see cref="UnitCategoryLibrary.AddCategory"/> automatically.
		/// </summary>
		internal PSDAcceleration() : base(eUnitCategory.PSDAcceleration, "PSD Acceleration")
		{
		}
		#endregion

		#region ( Constants    )

		//============ Cycle per Feet to Cycle per Meter ---->
		const double CyclePerFeetToCyclePerMeter = 3.280839895013123;
		//============ end Cycle per Feet to Cycle per Meter ---->
		
		//============ Cycle per Meter to Cycle per Feet ---->
		const double CyclePerMeterToCyclePerFeet = 0.3048;
		//============ end Cycle per Meter to Cycle per Feet ---->
		
		#endregion	
	
		#region ( Overrides    )
		
		protected override double CalculateScaleFactorDouble(eUnit aiOldUnit, eUnit aiNewUnit)
		{
			// Only these two directed pairs are defined. Every other pair, including the same unit
			// on both sides, returns 0.
			if(aiOldUnit == eUnit.CyclePerFeet && aiNewUnit == eUnit.CyclePerMeter)
				return CyclePerFeetToCyclePerMeter;
			if(aiOldUnit == eUnit.CyclePerMeter && aiNewUnit == eUnit.CyclePerFeet)
				return CyclePerMeterToCyclePerFeet;
		
			return 0;
		}
		
		protected override float CalculateScaleFactorSingle(eUnit aiOldUnit, eUnit aiNewUnit)
		{
			return Convert.ToSingle(CalculateScaleFactorDouble(aiOldUnit,aiNewUnit));
		}
		#endregion ( Override )
	}//End Class PSDAcceleration
}//End NameSpace Categories
