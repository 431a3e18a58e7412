
namespace LORDATIX.Units.Categories
{
	/// <summary>
	/// Summary description for Mass.
	/// </summary>
	public sealed class Mass : UnitCategory
	{
		#region		( Constructors )
		/// <summary> Base constructor only; registration will be done by <see cref="UnitCategoryLibrary.AddCategory"/> automatically.
		/// </summary>
		internal Mass() : base(eUnitCategory.Mass, "Mass")
		{
		}
		#endregion

		#region		( Constants )
		/// <summary>
		/// Constant used to calculate unit conversion.
		/// StandardGravityMeters
		/// </summary>
		internal const double StandardGravityMeters = 9.80665;

		/// <summary>
		/// Constant used to calculate unit conversion.
		/// StandardGravityFeet
		/// </summary>
		internal const double StandardGravityFeet = 32.17404855643044;

		/// <summary>
		/// Constant used to calculate unit conversion.
		/// PoundToKilogram
		/// </summary>
		internal const double PoundToKilogram = 0.453592370;

		/// <summary>
		/// Constant used to calculate unit conversion.
		/// PoundToTon
		/// </summary>
		internal const double PoundToTon = 0.0005;

		/// <summary>
		/// Constant used to calculate unit conversion.
		/// PoundToMetricTonne
		/// </summary>
		internal const double PoundToMetricTonne = 0.00045359237000000004;

		/// <summary>
		/// Constant used to calculate unit conversion.
		/// PoundToSlug
		/// </summary>
		internal const double PoundToSlug = 0.031080950171567256;

		/// <summary>
		/// Constant used to calculate unit conversion.
		/// KilogramToPound
		/// </summary>
		internal const double KilogramToPound = 2.2046226218487757;

		/// <summary>
		/// Constant used to calculate unit conversion.
		/// KilogramToSlug
		/// </summary>
		internal const double KilogramToSlug = 0.06852176585679176;

		/// <summary>
		/// Constant used to calculate unit conversion.
		/// KilogramToTon
		/// </summary>
		internal const double KilogramToTon = 0.001102311310924388;

		/// <summary>
		/// Constant used to calculate unit conversion.
		/// KilogramToMetricTonne
		/// </summary>
		internal const double KilogramToMetricTonne = 0.001;

		/// <summary>
		/// Constant used to calculate unit conversion.
		/// MetricTonneToKilogram
		/// </summary>
		internal const double MetricTonneToKilogram = 1000;

		/// <summary>
		/// Constant used to calculate unit conversion.
		/// MetricTonneToPound
		/// </summary>
		internal const double MetricTonneToPound = 2204.6226218487755;

		/// <summary>
		/// Constant used to calculate unit conversion.
		/// MetricTonneToSlug
		/// </summary>
		internal const double MetricTonneToSlug = 68.52176585679176;

		/// <summary>
		/// Constant used to calculate unit conversion.
		/// Converts from Metric tonne to Tons.
		/// </summary>
		internal const double MetricTonneToTon = 1.1023113109243878;

		/// <summary>
		/// Constant used to calculate unit conversion.
		/// SlugToPound
		/// </summary>
		internal const double SlugToPound = 32.17404855643044;

		/// <summary>
		/// Constant used to calculate unit conversion.
		/// SlugToTon
		/// </summary>
		internal const double SlugToTon = 0.01608702427821522;

		/// <summary>
		/// Constant used to calculate unit conversion.
		/// SlugToKilogram
		/// </summary>
		internal const double SlugToKilogram = 14.593902937206364;

		/// <summary>
		/// Constant used to calculate unit conversion.
		/// SlugToMetricTonne
		/// </summary>
		internal const double SlugToMetricTonne = 0.014593902937206363;

		/// <summary>
		/// Constant used to calculate unit conversion.
		/// TonToKilogram
		/// </summary>
		internal const double TonToKilogram = 907.18474;

		/// <summary>
		/// Constant used to calculate unit conversion.
		/// TonToMetricTonne
		/// </summary>
		internal const double TonToMetricTonne = 0.90718474;

		/// <summary>
		/// Constant used to calculate unit conversion.
		/// TonToPound
		/// </summary>
		internal const double TonToPound = 2000;

		/// <summary>
		/// Constant used to calculate unit conversion.
		/// TonToSlug
		/// </summary>
		internal const double TonToSlug = 62.16190034313451;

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
		/// The scale factor or -1, if this category does not define the
		/// conversion from <paramref name="aiOldUnit"/> to <paramref name="aiNewUnit"/>.
		/// </returns>
		protected override double CalculateScaleFactorDouble( eUnit aiOldUnit,
															 eUnit aiNewUnit )
		{
			// This category marks an undefined pair with -1, not 0 as the other categories here
			// do. Callers that test for 0 will treat -1 as a real factor. Same-unit pairs such as
			// Kilogram to Kilogram also return -1.
			double lfScaleFactor = -1;

			// Every pair among the five mass units is listed in both directions. Pairs are
			// distinct, so branch order does not matter.
			if ( aiOldUnit == eUnit.LBMass && aiNewUnit == eUnit.Kilogram )
				lfScaleFactor = PoundToKilogram;
			else if ( aiOldUnit == eUnit.LBMass && aiNewUnit == eUnit.MetricTonne )
				lfScaleFactor = PoundToMetricTonne;
			else if ( aiOldUnit == eUnit.LBMass && aiNewUnit == eUnit.Slug )
				lfScaleFactor = PoundToSlug;
			else if ( aiOldUnit == eUnit.LBMass && aiNewUnit == eUnit.Ton )
				lfScaleFactor = PoundToTon;
			else if ( aiOldUnit == eUnit.Kilogram && aiNewUnit == eUnit.LBMass )
				lfScaleFactor = KilogramToPound;
			else if ( aiOldUnit == eUnit.Kilogram && aiNewUnit == eUnit.MetricTonne )
				lfScaleFactor = KilogramToMetricTonne;
			else if ( aiOldUnit == eUnit.Kilogram && aiNewUnit == eUnit.Slug )
				lfScaleFactor = KilogramToSlug;
			else if ( aiOldUnit == eUnit.Kilogram && aiNewUnit == eUnit.Ton )
				lfScaleFactor = KilogramToTon;
			else if ( aiOldUnit == eUnit.MetricTonne && aiNewUnit == eUnit.Kilogram )
				lfScaleFactor = MetricTonneToKilogram;
			else if ( aiOldUnit == eUnit.MetricTonne && aiNewUnit == eUnit.LBMass )
				lfScaleFactor = MetricTonneToPound;
			else if ( aiOldUnit == eUnit.MetricTonne && aiNewUnit == eUnit.Slug )
				lfScaleFactor = MetricTonneToSlug;
			else if ( aiOldUnit == eUnit.MetricTonne && aiNewUnit == eUnit.Ton )
				lfScaleFactor = MetricTonneToTon;
			else if ( aiOldUnit == eUnit.Slug && aiNewUnit == eUnit.Kilogram )
				lfScaleFactor = SlugToKilogram;
			else if ( aiOldUnit == eUnit.Slug && aiNewUnit == eUnit.LBMass )
				lfScaleFactor = SlugToPound;
			else if ( aiOldUnit == eUnit.Slug && aiNewUnit == eUnit.MetricTonne )
				lfScaleFactor = SlugToMetricTonne;
			else if ( aiOldUnit == eUnit.Slug && aiNewUnit == eUnit.Ton )
				lfScaleFactor = SlugToTon;
			else if ( aiOldUnit == eUnit.Ton && aiNewUnit == eUnit.Kilogram )
				lfScaleFactor = TonToKilogram;
			else if ( aiOldUnit == eUnit.Ton && aiNewUnit == eUnit.LBMass )
				lfScaleFactor = TonToPound;
			else if ( aiOldUnit == eUnit.Ton && aiNewUnit == eUnit.MetricTonne )
				lfScaleFactor = TonToMetricTonne;
			else if ( aiOldUnit == eUnit.Ton && aiNewUnit == eUnit.Slug )
				lfScaleFactor = TonToSlug;

			// The float override casts this value directly, so -1 passes through unchanged as the
			// float marker.
			return lfScaleFactor;
		}
		////////////////////////////////////////////////////////////////////////

		protected override float CalculateScaleFactorSingle(eUnit aiOldUnit, eUnit aiNewUnit)
		{
			// Just convert our double result to a float
			return (float)this.CalculateScaleFactorDouble(aiOldUnit, aiNewUnit);

		} // End method CalculateScaleFactorSingle

		#endregion
	} // End class Mass
} // End namespace Units.Categories
