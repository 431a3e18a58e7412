/*
 * Numbers every unit the library knows. An explicit value starts each run of related units, and
 * each following member takes the previous value plus one. The values are not contiguous: 66, 88,
 * 108–109, 117, 125–126, 137–147, 151–152 and 204–209 have no member. A unit's position does not
 * imply its category; for instance, velocity units sit both at 24–28 and at MeterPerMin = 210.
 */
namespace LORDATIX.Units
{
  /// <summary>
  /// The defined unit IDs for the units.
  /// </summary>
  public enum UnitId
  {
    /// <summary>
    /// None is 0, the default value of any UnitId field or variable that has not been assigned. It
    /// is also the value the IUnitConverter lookups return when a code has no match.
    /// </summary>
    None = 0,
    
    /// <summary>
    /// Inches = 1 through Kilometers = 8 are set by implicit increments. Inserting a member here
    /// would shift every later implicit value in the run, up to the explicit PCI = 9.
    /// </summary>
    Inches = 1,
    Feet,
    Yards,
    Miles,
    Millimeters,
    Centimeters,
    Meters,
    Kilometers,

    PCI = 9,
    PCF,
    PCY,
    TonPerCUY,
    KGPerCUM,
    GramPerCUCM,
    MetricTonPerCUM,

    PSI = 16,
    PSF,
    Pa,
    KiloPa,
    MegaPa,

    LBF = 21,
    Kilogram,
    Newton,

    /// <summary>
    /// FeetPerSec = 24 makes FeetPerMin 25, KPH 26, MetersPerSec 27 and MPH 28, which meets the
    /// explicit SQInches = 29 without overlap.
    /// </summary>
    FeetPerSec = 24,
    FeetPerMin,
    KPH,
    MetersPerSec,
    MPH,

    SQInches = 29,
    SQFeet,
    SQYards,
    SQMeters,

    DegreesC = 33,
    Slug,
    DegreesF,

    /// <summary>
    /// This run mixes time and mass units: Days is 39, Ton is 40, MetricTonne 41 and Years 42.
    /// </summary>
    Seconds = 36,
    Minutes,
    Hours,
    Days,
    Ton,
    MetricTonne,
    Years,

    CUInches = 43,
    CUFeet,
    CUYards,
    CUCentimeters,
    CUMeters,

    Gallons = 48,
    Liters,

    MicrostrainsPerF = 50,
    MicrostrainsPerC,

    SQFtPer1000SQFt = 52,

    FtPer500Ft = 53,

    KiloNewton = 54,
    KIP,
    InchesPerMile,

    MetersPerKM = 57,
    WattHourPerSQMeter,
    MillimeterPerMeter,
    KSI,

    BTUPerSQFeet = 61,
    Poise,
    PascalsSecond,
    SlugPerFeetPerSecond,
    CP,
    
    FeetPerFoot = 67,
    FeetPerMile,

    Acre = 69,

    /// <summary>
    /// Metric = 70 and USCS = 71 share this enum with the unit members.
    /// </summary>
    Metric = 70,
    USCS,

    BTUPerHrFtDegF = 72,

    Mils = 73,
    BTUInchPerHrSQFtDegF,
    KiloJPerHrMDegC,
    WattPerMDegC,

    BTUPerLbDegF = 77,
    JoulPerKgDegC,
    BTUPerSecSQFt,
    BTUPerHrSQFt,
    WattPerSQM,

    Joul = 82,
    BTU,
    JoulePerKg,
    JoulePerMole,

    DegreesK = 86,
    DegreesR,

    LBFSub = 89,

    NewtonSecondPerSQM = 90,

    LBMass = 91,

    SQMetersPerKg = 92,
    SQFeetPerLb,

    DegreeFHours = 94,
    DegreeCHours,
    DegreeFDays,
    DegreeCDays,

    Percent = 98,

    Microstrains = 99,

    PSIServiceability = 100,

    DegreeDec = 101,
    MeterPerMeter = 102,
    SQMeterMeterPerCycle = 103,
    SQCentimeterMeterPerCycle = 104,
    SQCentimeterKilometerPerCycle = 105,
    SQMillimeterMeterPerCycle = 106,
    SQMillimeterKilometerPerCycle = 107,
    /// <summary>
    /// Values 108 and 109 are skipped here, so SQMillimeterKilometerPerCycle (107) is followed
    /// directly by 110.
    /// </summary>
    SQInchFeetPerCycle = 110,
    SQInchMilePerCycle = 111,
    SQFeetFeetPerCycle = 112,
    SQFeetMilePerCycle = 113,
    MeterPerCycle = 114,
    CentimeterPerCycle = 115,
    MilimeterPerCycle = 116,
    InchPerCycle = 118,
    FeetPerCycle = 119,
    OnePerMeterPerCycle = 120,
    MeterPerSQCentimeterPerCycle = 121,
    KilometerPerSQCentimeterPerCycle = 122,
    MeterPerSQMilimeterPerCycle = 123,
    KilometerPerSQMilimeterPerCycle = 124,
    FeetPerSQInchPerCycle = 127,
    MilePerSQInchPerCycle = 128,
    FeetPerSQFeetPerCycle = 129,
    MilePerSQFeetPerCycle = 130,
    CyclePerMeter = 131,
    CyclePerKilometer = 132,
    CyclePerFeet = 133,
    CyclePerMile = 134,
    KilometersPerCycle = 135,
    MilesPerCycle = 136,
    CentimetersPerMeter = 148,
    CentimetersPerKilometer = 149,
    MillimetersPerKilometer = 150,
    InchesPerFeet = 153,
    USDollarPerSQYards = 154,
    USDollarPerSQMeters = 155,
    SQYardsPerDay = 156,
    SQMetersPerDay = 157,
    StrainsDec = 158,
    PoundPerSQFeetPerHour = 159,
    KilogramPerSQMetersPerHour = 160,
    SpcWtPsiPerInch = 161,
    SpcWtPaPerMeter = 162,
    SpcWtMPaPerMeter = 163,
    SpcWtKPaPerMeter = 164,
    SpcWtLbfPerCUInches = 165,
    SpcWtLbfPerCUFeet = 166, 
    SpcWtLbfPerCUYards = 167,
    USDollarPerPound = 168,
    USDollarPerKilogram = 169,
    USDollarPerCUYards = 170,
    USDollarPerCUMeters = 171,
    Micron = 172,
    MillimetersPerMillimeter = 173,
    InchesPerInch = 174,
    CUFeetPerCUYards = 175,
    CUMetersPerCUMeters = 176,
    USDollarPerLiter = 177,
    USDollarPerFLOunce = 178,
    FLOuncePerLb = 179,
    FLOuncePer100Lb = 180,
    LiterPerKg = 181,
    LiterPerCUMeters = 182,
    FLOuncePerCUYards = 183,
    CCPerKg = 184,
    Coulomb = 185,
    mLPerKg = 186,
    KgPerSQMeter = 187,
    PoundPerSQYard = 188,
    USDollarPerTon = 189,
    FreqHertz = 190,
    FreqVPM = 191,
    MegaNewtonPerSQMeters = 192,
    MegaNewtonPerMeter = 193,
    NewtonPerMeter = 194,
    NewtonPerMiliMeter = 195,
    LbfPerFoot = 196,
    LbfPerInch = 197,
    TempDiffC = 198,
    TempDiffF = 199,
    TempDiffK = 200,
    TempDiffR = 201,
    KiloLbfPerInch = 202,
    MegaLbfPerInch = 203,

    /// <summary>
    /// MeterPerMin = 210 makes USFeet 211; PlaneAngleDegrees is then given 212 explicitly.
    /// </summary>
    MeterPerMin = 210,
    USFeet,

    PlaneAngleDegrees = 212,
    PlaneAngleRadians = 213,

    StrainsPerInch = 214,
    StrainsPerCentimeter = 215,
    MicrostrainsPerInch = 216,
    MicrostrainsPerCentimeter = 217
  }
}
