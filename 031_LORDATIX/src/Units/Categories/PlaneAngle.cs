using System;

namespace LORDATIX.Units.Categories
{
	/// <summary>
	/// Summary description for PlaneAngle.
	/// </summary>
	public sealed class PlaneAngle : UnitCategory
	{
		#region ( Constructors )
		/// <summary> Base constructor only; registration will be done by <see cref="UnitCategoryLibrary.AddCategory"/> automatically.
		/// </summary>
		internal PlaneAngle() : base(eUnitCategory.PlaneAngle, "Plane Angle")
		{
		}
		#endregion

		#region ( Constants    )
		/// <summary>
		/// Constants used in scale factor generation.
		/// </summary>
		/// <remarks>
		/// Exact Conversion. 360° = 2Pi Rad
		/// </remarks>
		const double RadianToDegree = 57.29577951308232;

		/// <summary>
		/// Constants used in scale factor generation.
		/// </summary>
		const double DegreeToRadian = 0.0174532925199433;
		#endregion ( End constants )

		#region ( Overrides    )
		/// <summary>
		/// 180 / π = 57.2957795…, so π rad gives 180°. Any other pair, same-unit pairs included,
		/// returns 0.
		/// </summary>
		protected override double CalculateScaleFactorDouble(eUnit aiOldUnit, eUnit aiNewUnit)
		{
			if(aiOldUnit == eUnit.PlaneAngleRadians && aiNewUnit == eUnit.PlaneAngleDegrees)
				return RadianToDegree;
			if(aiOldUnit == eUnit.PlaneAngleDegrees && aiNewUnit == eUnit.PlaneAngleRadians)
				return DegreeToRadian;
		
			return 0;
		}

		protected override float CalculateScaleFactorSingle(eUnit aiOldUnit, eUnit aiNewUnit)
		{
			// Convert.ToSingle narrows to float precision. The 0 marker stays 0.
			return Convert.ToSingle(CalculateScaleFactorDouble(aiOldUnit,aiNewUnit));
		}
		#endregion ( Override )
	}
}
