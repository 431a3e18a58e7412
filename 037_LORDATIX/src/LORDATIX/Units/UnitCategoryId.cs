namespace LORDATIX.Units
{
  /// <summary>
  /// The defined Category IDs for the units.  The <b>Inconvertible</b> member is
  /// for custom units that have no known base unit of their own category.
  /// </summary>
  public enum UnitCategoryId
  {
    /// <summary>
    /// The values are fixed numbers and have gaps, so stored or serialized ids stay valid only if
    /// existing numbers are never renumbered.
    /// </summary>
    Undefined = 0,
    None = 1,
    Distance = 2,
    Area = 3,
    SurfaceArea = 4,
    Volume = 5,
    Time = 6,
    Velocity = 7,
    Mass = 8,
    SpecificWeight = 10,
    Force = 11,
    Pressure = 12,
    AbsoluteViscosity = 13,
    Temperature = 15,
    CTE = 16,
    ThermalConductivity = 17,
    HeatFlux = 18,
    HeatEnergy = 19,
    SpecificHeat = 20,
    HeatOfHydration = 21,
    ActivationEnergy = 22,
    PCCMaturityTempTimeFactor = 23,
    /// <summary>
    /// Units in this category have no base unit to convert through.
    /// </summary>
    Inconvertible = 25,
    PSDElevation = 26,
    PSDSlopeWaveNumber = 27,
    PSDAcceleration = 28,
    Slope = 31,
    UnitCostByArea = 32,
    MaintenanceRate = 33,
    Percentage = 34,
    Strains = 35,
    EvaporationRate = 36,
    UnitCostByMass = 37,
    UnitCostByVolume = 38,
    VolumeFraction = 39,
    VolumePerUnitMass = 40,
    Charge = 41,
    Bleeding = 42,
    TemporalFrequencies = 43,
    TranslationalStiffness = 44,
    TemperatureDifferential = 45,
    StrengthToMaturityRatio = 46,
    PlaneAngle = 47
  }
}
