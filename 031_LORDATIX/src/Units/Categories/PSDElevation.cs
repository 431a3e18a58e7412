using System;

namespace LORDATIX.Units.Categories
{
	/// <summary>
	/// Summary description for PSDElevation.
	/// </summary>
	public sealed class PSDElevation:UnitCategory
	{	
		#region ( Constructors )
		/// <summary> Base constructor only; registration will be done by <see cref="UnitCategoryLibrary.AddCategory"/> automatically.
		/// </summary>
		internal PSDElevation() : base(eUnitCategory.PSDElevation, "PSD Elevation")
		{
		}
		#endregion

		#region ( Constants    )
		
		//============ SQ_M.m/cycle to ft2.ft/Cycle ---->
		const double SQMeterMeterPerCycleToSQFeetFeetPerCycle = 35.31466672148858;
		//============ end SQ_M.m/cycle to ft2.ft/Cycle ---->

		#endregion	
	
		#region ( Overrides    )
		
		protected override double CalculateScaleFactorDouble(eUnit aiOldUnit, eUnit aiNewUnit)
		{
			// Only this one direction is defined, so the reverse direction and every other pair
			// return 0. The value equals 3.2808399³, one factor of meters-to-feet for each length
			// dimension.
			if(aiOldUnit == eUnit.SQMeterMeterPerCycle && aiNewUnit == eUnit.SQFeetFeetPerCycle)
				return SQMeterMeterPerCycleToSQFeetFeetPerCycle;
			return 0;
		}
		
		protected override float CalculateScaleFactorSingle(eUnit aiOldUnit, eUnit aiNewUnit)
		{
			return Convert.ToSingle(CalculateScaleFactorDouble(aiOldUnit,aiNewUnit));
		}
		#endregion ( Override )
	}//End Class PSDElevation
}//End NameSpace Categories
