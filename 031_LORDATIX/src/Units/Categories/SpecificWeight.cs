
namespace LORDATIX.Units.Categories
{
	/// <summary>
	/// Summary description for SpecificWeight.
	/// </summary>
	public sealed class SpecificWeight : UnitCategory
	{

		#region		( Constructors )
		/// <summary> Base constructor only; registration will be done by <see cref="UnitCategoryLibrary.AddCategory"/> automatically.
		/// </summary>
		internal SpecificWeight() : base(eUnitCategory.SpecificWeight, "Specific Weight")
		{
		}
		#endregion

		#region		( Constants )
		///<summary>
		/// Constants used to calculate.
		/// </summary>
		const double PsiPerInchToMegaPascalPerMeter = 0.27144712598425197;

		///<summary>
		/// Constants used to calculate.
		/// </summary>
		const double MegaPascalPerMeterToPsiPerInch = 3.6839586949909906;

		///<summary>
		/// Constants used to calculate.
		/// </summary>
		const double PsiPerInchToKiloPascalPerMeter = 271.44712598425197;

		#endregion
	
		#region		( Overrides )

		////////////////////////////////////////////////////////////////////////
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
			// 0.006894757 MPa per psi divided by 0.0254 m per inch gives about 0.271447 MPa/m for
			// each psi/in.
			if( aiOldUnit == eUnit.SpcWtPsiPerInch && aiNewUnit == eUnit.SpcWtMPaPerMeter)
				return PsiPerInchToMegaPascalPerMeter;
			// This is the inverse of the factor above: 1 / 0.271447 ≈ 3.68396.
			if( aiOldUnit == eUnit.SpcWtMPaPerMeter && aiNewUnit == eUnit.SpcWtPsiPerInch)
				return MegaPascalPerMeterToPsiPerInch;
			// 1000 kPa to the MPa; the base class derives KPa/m to psi/in from this pair.
			if( aiOldUnit == eUnit.SpcWtPsiPerInch && aiNewUnit == eUnit.SpcWtKPaPerMeter)
				return PsiPerInchToKiloPascalPerMeter;
			// Zero marks any other pair, same-unit pairs included.
			return 0;
		}
		////////////////////////////////////////////////////////////////////////

		protected override float CalculateScaleFactorSingle(eUnit aiOldUnit, eUnit aiNewUnit)
		{
			// Just convert our double result to a float
			return (float)this.CalculateScaleFactorDouble(aiOldUnit, aiNewUnit);

		} // End method CalculateScaleFactorSingle

		#endregion
	} // End class SpecificWeight
} // End namespace Units.Categories
