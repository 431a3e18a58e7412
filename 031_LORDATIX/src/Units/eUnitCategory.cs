/*
 * Kinds of quantity a unit can measure; Undefined (0) is the default, and None (1) is a separate
 * value.
 */
namespace LORDATIX.Units
{
	public enum eUnitCategory
	{
		Undefined, 
		None,
		Distance,
		Area,
		SurfaceArea,
		Volume,
		Time,
		Velocity,
		Mass,
		/// <summary>
		/// 9 is skipped; the following members count on from 10, so Force is 11.
		/// </summary>
		SpecificWeight = 10,
		Force,
		Pressure,
		AbsoluteViscosity,
		Temperature = 15,
		CTE,
		ThermalConductivity,
		HeatFlux,
		HeatEnergy,
		SpecificHeat,
		HeatOfHydration,
		ActivationEnergy,
		PCCMaturityTempTimeFactor,
		Inconvertible = 25,
		PSDElevation,
		PSDSlopeWaveNumber,
		PSDAcceleration,
		/// <summary>
		/// 29 and 30 are skipped, which puts PlaneAngle at 47; inserting a member in the middle
		/// would shift every later implicit value.
		/// </summary>
		Slope = 31,
		UnitCostByArea,
		MaintenanceRate,
		Percentage,
		Strains,
		EvaporationRate,
		UnitCostByMass,
		UnitCostByVolume,
		VolumeFraction,
		VolumePerUnitMass,
		Charge,
		Bleeding,
		TemporalFrequencies,
		TranslationalStiffness,
		TemperatureDifferential,
		StrengthToMaturityRatio,
		PlaneAngle
	}
}
