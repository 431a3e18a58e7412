using System;

namespace LORDATIX.Units.Categories
{
	/// <summary>
	/// Summary description for PSDSlope.
	/// </summary>
	public sealed class PSDSlope:UnitCategory
	{	
		#region ( Constructors )
		/// <summary> Base constructor only; registration will be done by <see cref="UnitCategoryLibrary.AddCategory"/> automatically.
		/// </summary>
		internal PSDSlope() : base(eUnitCategory.PSDSlopeWaveNumber, "PSD Slope")
		{
		}
		#endregion

		#region ( Constants    )
		//============ MeterPerCycle to FeetPerCycle ---->
		const double MeterPerCycleToFeetPerCycle = 3.280839895013123;
		//============ end MeterPerCycle to FeetPerCycle---->

		#endregion	
	
		#region ( Overrides    )
		
		protected override double CalculateScaleFactorDouble(eUnit aiOldUnit, eUnit aiNewUnit)
		{
			// Only meters to feet per cycle is defined. The reverse direction returns 0. The
			// factor is 1 / 0.3048.
			if(aiOldUnit == eUnit.MeterPerCycle && aiNewUnit == eUnit.FeetPerCycle)
				return MeterPerCycleToFeetPerCycle;

			return 0;
		}
		
		protected override float CalculateScaleFactorSingle(eUnit aiOldUnit, eUnit aiNewUnit)
		{
			return Convert.ToSingle(CalculateScaleFactorDouble(aiOldUnit,aiNewUnit));
		}
		#endregion ( Override )
	}//End Class PSDSlope
}//End NameSpace Categories
