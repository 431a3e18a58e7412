/*
 * Builds the two lookup tables the unit system starts from: one maps unit category ids to category
 * objects made by a supplied factory, and the other maps unit ids to Unit records written out by
 * hand. The two tables are linked only through each Unit's Category value, which is a
 * UnitCategoryId. That id has a key in the category table only if the factory built a category for
 * it. Both methods allocate fresh dictionaries on every call and keep no state, so callers own
 * what they receive and may call the two methods in either order.
 */
using LORDATIX.Units.Categories;

namespace LORDATIX.Units;

/// <summary>
/// Hard-coded collection of unit types
/// </summary>
internal static class Data
{
  /// <summary>
  /// List of unit categories. Each category contains conversion factors and methods to convert between units.
  /// </summary>
  public static Dictionary<UnitCategoryId, UnitCategory> LoadCategories(IUnitCategoryFactory categoryFactory)
  {
    // The 20 is only an initial capacity hint. If the factory yields more categories, the
    // dictionary grows on its own; if it yields fewer, the spare slots stay empty.
    Dictionary<UnitCategoryId, UnitCategory> categories = new(20);
    // Enum.GetValues yields every declared UnitCategoryId, including None, Undefined and
    // Inconvertible, which units in LoadUnits point at. The factory alone decides which of these
    // ids get a category object.
    foreach (UnitCategoryId categoryId in Enum.GetValues<UnitCategoryId>())
    {
      // If categoryFactory is null, this line throws a NullReferenceException on the first pass.
      // An exception thrown inside Create propagates the same way, and in both cases no partial
      // dictionary reaches the caller.
      var category = categoryFactory.Create(categoryId);
      // A null result means the factory has no category object for this id. Because such ids are
      // skipped, the returned dictionary can hold fewer keys than the enum has values. Looking
      // such an id up with the indexer throws KeyNotFoundException, while TryGetValue returns
      // false.
      if (category is not null)
        categories.Add(categoryId, category);
    }
    // The dictionary is handed out without a copy kept here. Changes the caller makes to it are
    // not seen by later calls, because each call builds a new one.
    return categories;
  }

  /// <summary>
  /// Returns a new dictionary keyed by UnitId. Each entry holds a Unit that repeats its key in ID
  /// and carries a category id, a Metric flag, a USCS flag, a long display name and a short display
  /// name. Nothing is read from outside; every entry is written out below.
  /// </summary>
  public static Dictionary<UnitId, Unit> LoadUnits()
  {
    // 192 entries are added below, so the initial capacity of 220 leaves 28 free slots. Adding up
    // to 28 more units needs no resize, and going past that only triggers the dictionary's normal
    // growth.
    Dictionary<UnitId, Unit> unitTypes = new(220);

    // The None unit uses the None value of both enums and sets neither flag, so a lookup of
    // UnitId.None succeeds and yields a unit that belongs to no system. Dictionary.Add throws
    // ArgumentException on a repeated key, so each UnitId may appear only once in this method; a
    // duplicated line fails at load time instead of overwriting an entry.
    unitTypes.Add(UnitId.None, new Unit() { Category = UnitCategoryId.None, ID = UnitId.None, Metric = false, USCS = false, LongName = "None", ShortName = "None" });
    // The four US customary lengths set USCS and clear Metric, and the metric lengths that follow
    // do the reverse. No entry in the table sets both flags, but several set neither. The flags
    // are therefore not complements, and a filter must test the flag it wants rather than negate
    // the other one.
    unitTypes.Add(UnitId.Inches, new Unit() { Category = UnitCategoryId.Distance, ID = UnitId.Inches, Metric = false, USCS = true, LongName = "Inches", ShortName = "in" });
    unitTypes.Add(UnitId.Feet, new Unit() { Category = UnitCategoryId.Distance, ID = UnitId.Feet, Metric = false, USCS = true, LongName = "Feet", ShortName = "ft" });
    unitTypes.Add(UnitId.Yards, new Unit() { Category = UnitCategoryId.Distance, ID = UnitId.Yards, Metric = false, USCS = true, LongName = "Yards", ShortName = "yd" });
    // LongName and ShortName are independent strings. Here the short form is "mile", while for
    // many later units the two strings are identical.
    unitTypes.Add(UnitId.Miles, new Unit() { Category = UnitCategoryId.Distance, ID = UnitId.Miles, Metric = false, USCS = true, LongName = "Miles", ShortName = "mile" });
    // The metric lengths share the Distance category id with the US ones, so the flags, not the
    // category, tell the two systems apart within Distance.
    unitTypes.Add(UnitId.Millimeters, new Unit() { Category = UnitCategoryId.Distance, ID = UnitId.Millimeters, Metric = true, USCS = false, LongName = "Millimeters", ShortName = "mm" });
    unitTypes.Add(UnitId.Centimeters, new Unit() { Category = UnitCategoryId.Distance, ID = UnitId.Centimeters, Metric = true, USCS = false, LongName = "Centimeters", ShortName = "cm" });
    unitTypes.Add(UnitId.Meters, new Unit() { Category = UnitCategoryId.Distance, ID = UnitId.Meters, Metric = true, USCS = false, LongName = "Meters", ShortName = "m" });
    unitTypes.Add(UnitId.Kilometers, new Unit() { Category = UnitCategoryId.Distance, ID = UnitId.Kilometers, Metric = true, USCS = false, LongName = "Kilometers", ShortName = "km" });
    // PCI, PCF, PCY and TonPerCUY share the SpecificWeight category with the metric entries that
    // follow and with the SpcWt entries near the end. One category id therefore covers labels that
    // show mass per volume and labels that show force per volume or pressure per length.
    unitTypes.Add(UnitId.PCI, new Unit() { Category = UnitCategoryId.SpecificWeight, ID = UnitId.PCI, Metric = false, USCS = true, LongName = "lb/in³", ShortName = "lb/in³" });
    unitTypes.Add(UnitId.PCF, new Unit() { Category = UnitCategoryId.SpecificWeight, ID = UnitId.PCF, Metric = false, USCS = true, LongName = "lb/ft³", ShortName = "lb/ft³" });
    unitTypes.Add(UnitId.PCY, new Unit() { Category = UnitCategoryId.SpecificWeight, ID = UnitId.PCY, Metric = false, USCS = true, LongName = "lb/yd³", ShortName = "lb/yd³" });
    unitTypes.Add(UnitId.TonPerCUY, new Unit() { Category = UnitCategoryId.SpecificWeight, ID = UnitId.TonPerCUY, Metric = false, USCS = true, LongName = "ton/yd", ShortName = "ton/yd" });
    // The three metric specific-weight entries set Metric and clear USCS, matching the pattern
    // used for the US entries just above.
    unitTypes.Add(UnitId.KGPerCUM, new Unit() { Category = UnitCategoryId.SpecificWeight, ID = UnitId.KGPerCUM, Metric = true, USCS = false, LongName = "kg/m³", ShortName = "kg/m³" });
    unitTypes.Add(UnitId.GramPerCUCM, new Unit() { Category = UnitCategoryId.SpecificWeight, ID = UnitId.GramPerCUCM, Metric = true, USCS = false, LongName = "gram/cm³", ShortName = "gram/cm³" });
    unitTypes.Add(UnitId.MetricTonPerCUM, new Unit() { Category = UnitCategoryId.SpecificWeight, ID = UnitId.MetricTonPerCUM, Metric = true, USCS = false, LongName = "metric ton / m³", ShortName = "metric ton / m³" });
    // Pressure entries are spread through the table: psi and psf are USCS, and Pa, kPa and MPa are
    // metric. KSI, added later, sets neither flag, and MegaNewtonPerSQMeters, added near the end,
    // is metric. A unit's key and Category place it in a group, not its position in this method.
    unitTypes.Add(UnitId.PSI, new Unit() { Category = UnitCategoryId.Pressure, ID = UnitId.PSI, Metric = false, USCS = true, LongName = "psi", ShortName = "psi" });
    unitTypes.Add(UnitId.PSF, new Unit() { Category = UnitCategoryId.Pressure, ID = UnitId.PSF, Metric = false, USCS = true, LongName = "psf", ShortName = "psf" });
    unitTypes.Add(UnitId.Pa, new Unit() { Category = UnitCategoryId.Pressure, ID = UnitId.Pa, Metric = true, USCS = false, LongName = "Pa", ShortName = "Pa" });
    unitTypes.Add(UnitId.KiloPa, new Unit() { Category = UnitCategoryId.Pressure, ID = UnitId.KiloPa, Metric = true, USCS = false, LongName = "kPa", ShortName = "kPa" });
    unitTypes.Add(UnitId.MegaPa, new Unit() { Category = UnitCategoryId.Pressure, ID = UnitId.MegaPa, Metric = true, USCS = false, LongName = "MPa", ShortName = "MPa" });
    // LBF and the later LBFSub are USCS, while Newton, KiloNewton and KIP set neither flag. A
    // caller that picks force units by the Metric flag therefore gets none from this category.
    unitTypes.Add(UnitId.LBF, new Unit() { Category = UnitCategoryId.Force, ID = UnitId.LBF, Metric = false, USCS = true, LongName = "lbf", ShortName = "lbf" });
    // Kilogram sits between force entries but is filed under Mass. The order of Add calls does not
    // affect lookup by key, so grouping by line is only visual.
    unitTypes.Add(UnitId.Kilogram, new Unit() { Category = UnitCategoryId.Mass, ID = UnitId.Kilogram, Metric = true, USCS = false, LongName = "kg", ShortName = "kg" });
    // Newton sets neither system flag even though its symbol is "N"; code that picks metric units
    // only by the Metric flag will pass it over.
    unitTypes.Add(UnitId.Newton, new Unit() { Category = UnitCategoryId.Force, ID = UnitId.Newton, Metric = false, USCS = false, LongName = "N", ShortName = "N" });
    // Both foot-based velocity units set neither flag, while MPH is USCS, so a USCS-only velocity
    // filter returns MPH alone. KPH, MetersPerSec and the later MeterPerMin are the metric ones.
    unitTypes.Add(UnitId.FeetPerSec, new Unit() { Category = UnitCategoryId.Velocity, ID = UnitId.FeetPerSec, Metric = false, USCS = false, LongName = "f/s", ShortName = "f/s" });
    unitTypes.Add(UnitId.FeetPerMin, new Unit() { Category = UnitCategoryId.Velocity, ID = UnitId.FeetPerMin, Metric = false, USCS = false, LongName = "feet/minute", ShortName = "ft/min" });
    unitTypes.Add(UnitId.KPH, new Unit() { Category = UnitCategoryId.Velocity, ID = UnitId.KPH, Metric = true, USCS = false, LongName = "kph", ShortName = "kph" });
    unitTypes.Add(UnitId.MetersPerSec, new Unit() { Category = UnitCategoryId.Velocity, ID = UnitId.MetersPerSec, Metric = true, USCS = false, LongName = "m/s", ShortName = "m/s" });
    unitTypes.Add(UnitId.MPH, new Unit() { Category = UnitCategoryId.Velocity, ID = UnitId.MPH, Metric = false, USCS = true, LongName = "mph", ShortName = "mph" });
    // Area has three USCS square units here plus Acre later, against a single metric unit,
    // SQMeters, so a metric-only area list has one choice.
    unitTypes.Add(UnitId.SQInches, new Unit() { Category = UnitCategoryId.Area, ID = UnitId.SQInches, Metric = false, USCS = true, LongName = "in²", ShortName = "in²" });
    unitTypes.Add(UnitId.SQFeet, new Unit() { Category = UnitCategoryId.Area, ID = UnitId.SQFeet, Metric = false, USCS = true, LongName = "ft²", ShortName = "ft²" });
    unitTypes.Add(UnitId.SQYards, new Unit() { Category = UnitCategoryId.Area, ID = UnitId.SQYards, Metric = false, USCS = true, LongName = "yd²", ShortName = "yd²" });
    unitTypes.Add(UnitId.SQMeters, new Unit() { Category = UnitCategoryId.Area, ID = UnitId.SQMeters, Metric = true, USCS = false, LongName = "m²", ShortName = "m²" });
    // Temperature holds absolute scales: DegreesC is metric, DegreesF is USCS, and DegreesK and
    // DegreesR set neither flag. Their short names are reused by the TempDiff entries near the
    // end, which sit in TemperatureDifferential; the id tells an absolute reading from a
    // difference.
    unitTypes.Add(UnitId.DegreesC, new Unit() { Category = UnitCategoryId.Temperature, ID = UnitId.DegreesC, Metric = true, USCS = false, LongName = "°C", ShortName = "°C" });
    // Slug is a USCS Mass unit. LBMass, added later, is the other USCS mass entry.
    unitTypes.Add(UnitId.Slug, new Unit() { Category = UnitCategoryId.Mass, ID = UnitId.Slug, Metric = false, USCS = true, LongName = "slug", ShortName = "slug" });
    unitTypes.Add(UnitId.DegreesF, new Unit() { Category = UnitCategoryId.Temperature, ID = UnitId.DegreesF, Metric = false, USCS = true, LongName = "°F", ShortName = "°F" });
    // All five time units (seconds through years) set neither flag, so no time unit is reported as
    // part of either system.
    unitTypes.Add(UnitId.Seconds, new Unit() { Category = UnitCategoryId.Time, ID = UnitId.Seconds, Metric = false, USCS = false, LongName = "seconds", ShortName = "sec" });
    unitTypes.Add(UnitId.Minutes, new Unit() { Category = UnitCategoryId.Time, ID = UnitId.Minutes, Metric = false, USCS = false, LongName = "minutes", ShortName = "minutes" });
    unitTypes.Add(UnitId.Hours, new Unit() { Category = UnitCategoryId.Time, ID = UnitId.Hours, Metric = false, USCS = false, LongName = "hour", ShortName = "hr" });
    unitTypes.Add(UnitId.Days, new Unit() { Category = UnitCategoryId.Time, ID = UnitId.Days, Metric = false, USCS = false, LongName = "day", ShortName = "day" });
    // Ton and MetricTonne are Mass units with neither flag set, while Kilogram is metric and Slug
    // and LBMass are USCS.
    unitTypes.Add(UnitId.Ton, new Unit() { Category = UnitCategoryId.Mass, ID = UnitId.Ton, Metric = false, USCS = false, LongName = "ton", ShortName = "ton" });
    unitTypes.Add(UnitId.MetricTonne, new Unit() { Category = UnitCategoryId.Mass, ID = UnitId.MetricTonne, Metric = false, USCS = false, LongName = "metric tonne", ShortName = "metric tonne" });
    unitTypes.Add(UnitId.Years, new Unit() { Category = UnitCategoryId.Time, ID = UnitId.Years, Metric = false, USCS = false, LongName = "year", ShortName = "year" });
    // Volume: the three cubic US units and Gallons are USCS, and CUMeters and Liters are metric.
    // CUCentimeters, with label "cc", sets neither flag.
    unitTypes.Add(UnitId.CUInches, new Unit() { Category = UnitCategoryId.Volume, ID = UnitId.CUInches, Metric = false, USCS = true, LongName = "inch³", ShortName = "inch³" });
    unitTypes.Add(UnitId.CUFeet, new Unit() { Category = UnitCategoryId.Volume, ID = UnitId.CUFeet, Metric = false, USCS = true, LongName = "ft³", ShortName = "ft³" });
    unitTypes.Add(UnitId.CUYards, new Unit() { Category = UnitCategoryId.Volume, ID = UnitId.CUYards, Metric = false, USCS = true, LongName = "yard³", ShortName = "yard³" });
    unitTypes.Add(UnitId.CUCentimeters, new Unit() { Category = UnitCategoryId.Volume, ID = UnitId.CUCentimeters, Metric = false, USCS = false, LongName = "cc", ShortName = "cc" });
    unitTypes.Add(UnitId.CUMeters, new Unit() { Category = UnitCategoryId.Volume, ID = UnitId.CUMeters, Metric = true, USCS = false, LongName = "m³", ShortName = "m³" });
    unitTypes.Add(UnitId.Gallons, new Unit() { Category = UnitCategoryId.Volume, ID = UnitId.Gallons, Metric = false, USCS = true, LongName = "gal", ShortName = "gal" });
    unitTypes.Add(UnitId.Liters, new Unit() { Category = UnitCategoryId.Volume, ID = UnitId.Liters, Metric = true, USCS = false, LongName = "liter", ShortName = "liter" });
    // CTE pairs one unit per system: the Fahrenheit-based one is USCS and the Celsius-based one is
    // metric. Several later categories follow the same one-per-system pairing, among them
    // UnitCostByArea, MaintenanceRate, EvaporationRate and Bleeding.
    unitTypes.Add(UnitId.MicrostrainsPerF, new Unit() { Category = UnitCategoryId.CTE, ID = UnitId.MicrostrainsPerF, Metric = false, USCS = true, LongName = "microstrains/°F", ShortName = "microstrains/°F" });
    unitTypes.Add(UnitId.MicrostrainsPerC, new Unit() { Category = UnitCategoryId.CTE, ID = UnitId.MicrostrainsPerC, Metric = true, USCS = false, LongName = "microstrains/°C", ShortName = "microstrains/°C" });
    // Inconvertible groups exactly seven entries in this table: SQFtPer1000SQFt, FtPer500Ft,
    // WattHourPerSQMeter, BTUPerSQFeet, Metric, USCS and PSIServiceability. Each keeps its own
    // system flags, and whether a category object exists for this id depends on the factory passed
    // to LoadCategories.
    unitTypes.Add(UnitId.SQFtPer1000SQFt, new Unit() { Category = UnitCategoryId.Inconvertible, ID = UnitId.SQFtPer1000SQFt, Metric = false, USCS = true, LongName = "ft²/1000 ft²", ShortName = "ft²/1000 ft²" });
    unitTypes.Add(UnitId.FtPer500Ft, new Unit() { Category = UnitCategoryId.Inconvertible, ID = UnitId.FtPer500Ft, Metric = false, USCS = true, LongName = "ft/ 500 ft", ShortName = "ft/ 500 ft" });
    // KiloNewton and KIP both set neither flag, like Newton above, so no force unit in the table
    // is marked metric.
    unitTypes.Add(UnitId.KiloNewton, new Unit() { Category = UnitCategoryId.Force, ID = UnitId.KiloNewton, Metric = false, USCS = false, LongName = "kN", ShortName = "kN" });
    unitTypes.Add(UnitId.KIP, new Unit() { Category = UnitCategoryId.Force, ID = UnitId.KIP, Metric = false, USCS = false, LongName = "kip", ShortName = "kip" });
    // Slope has twelve entries added at scattered points. The USCS ones are InchesPerMile,
    // FeetPerFoot, FeetPerMile, InchesPerFeet and InchesPerInch; the metric ones are MetersPerKM,
    // MillimeterPerMeter, MeterPerMeter, CentimetersPerMeter, CentimetersPerKilometer,
    // MillimetersPerKilometer and MillimetersPerMillimeter.
    unitTypes.Add(UnitId.InchesPerMile, new Unit() { Category = UnitCategoryId.Slope, ID = UnitId.InchesPerMile, Metric = false, USCS = true, LongName = "inches/mile", ShortName = "in/mi" });
    unitTypes.Add(UnitId.MetersPerKM, new Unit() { Category = UnitCategoryId.Slope, ID = UnitId.MetersPerKM, Metric = true, USCS = false, LongName = "m/km", ShortName = "m/km" });
    // WattHourPerSQMeter is flagged metric but filed under Inconvertible, not under HeatFlux with
    // WattPerSQM.
    unitTypes.Add(UnitId.WattHourPerSQMeter, new Unit() { Category = UnitCategoryId.Inconvertible, ID = UnitId.WattHourPerSQMeter, Metric = true, USCS = false, LongName = "W-hr/m²", ShortName = "W-hr/m²" });
    unitTypes.Add(UnitId.MillimeterPerMeter, new Unit() { Category = UnitCategoryId.Slope, ID = UnitId.MillimeterPerMeter, Metric = true, USCS = false, LongName = "mm/m", ShortName = "mm/m" });
    // KSI is in Pressure with psi and psf but sets neither flag, so a USCS-only pressure list
    // holds psi and psf without ksi.
    unitTypes.Add(UnitId.KSI, new Unit() { Category = UnitCategoryId.Pressure, ID = UnitId.KSI, Metric = false, USCS = false, LongName = "ksi", ShortName = "ksi" });
    unitTypes.Add(UnitId.BTUPerSQFeet, new Unit() { Category = UnitCategoryId.Inconvertible, ID = UnitId.BTUPerSQFeet, Metric = false, USCS = false, LongName = "BTU/²", ShortName = "BTU/²" });
    // In absolute viscosity, only SlugPerFeetPerSecond is USCS and only NewtonSecondPerSQM, added
    // later, is metric. Poise, PascalsSecond and CP set neither flag.
    unitTypes.Add(UnitId.Poise, new Unit() { Category = UnitCategoryId.AbsoluteViscosity, ID = UnitId.Poise, Metric = false, USCS = false, LongName = "poise", ShortName = "poise" });
    unitTypes.Add(UnitId.PascalsSecond, new Unit() { Category = UnitCategoryId.AbsoluteViscosity, ID = UnitId.PascalsSecond, Metric = false, USCS = false, LongName = "Pa*s", ShortName = "Pa*s" });
    unitTypes.Add(UnitId.SlugPerFeetPerSecond, new Unit() { Category = UnitCategoryId.AbsoluteViscosity, ID = UnitId.SlugPerFeetPerSecond, Metric = false, USCS = true, LongName = "slug/ft/s", ShortName = "slug/ft/s" });
    unitTypes.Add(UnitId.CP, new Unit() { Category = UnitCategoryId.AbsoluteViscosity, ID = UnitId.CP, Metric = false, USCS = false, LongName = "cp", ShortName = "cp" });
    // FeetPerFoot and FeetPerMile join the Slope category as USCS entries.
    unitTypes.Add(UnitId.FeetPerFoot, new Unit() { Category = UnitCategoryId.Slope, ID = UnitId.FeetPerFoot, Metric = false, USCS = true, LongName = "ft/ft", ShortName = "ft/ft" });
    unitTypes.Add(UnitId.FeetPerMile, new Unit() { Category = UnitCategoryId.Slope, ID = UnitId.FeetPerMile, Metric = false, USCS = true, LongName = "ft/mile", ShortName = "ft/mile" });
    // Acre is the fourth USCS Area unit, alongside the three square units above.
    unitTypes.Add(UnitId.Acre, new Unit() { Category = UnitCategoryId.Area, ID = UnitId.Acre, Metric = false, USCS = true, LongName = "acre", ShortName = "acre" });
    // The Metric and USCS entries are units named after the two systems. Each sets only its own
    // flag, and both sit in Inconvertible.
    unitTypes.Add(UnitId.Metric, new Unit() { Category = UnitCategoryId.Inconvertible, ID = UnitId.Metric, Metric = true, USCS = false, LongName = "Metric", ShortName = "Metric" });
    unitTypes.Add(UnitId.USCS, new Unit() { Category = UnitCategoryId.Inconvertible, ID = UnitId.USCS, Metric = false, USCS = true, LongName = "USCS", ShortName = "USCS" });
    // Thermal conductivity has two USCS BTU-based units and two metric ones (kJ and W based), so
    // each system offers a choice of two.
    unitTypes.Add(UnitId.BTUPerHrFtDegF, new Unit() { Category = UnitCategoryId.ThermalConductivity, ID = UnitId.BTUPerHrFtDegF, Metric = false, USCS = true, LongName = "BTU/(h-ft-°F)", ShortName = "BTU/(h-ft-°F)" });
    // Mils joins the Distance category as a USCS unit after the first distance block. Position in
    // this method has no effect on its category.
    unitTypes.Add(UnitId.Mils, new Unit() { Category = UnitCategoryId.Distance, ID = UnitId.Mils, Metric = false, USCS = true, LongName = "Mils", ShortName = "Mils" });
    unitTypes.Add(UnitId.BTUInchPerHrSQFtDegF, new Unit() { Category = UnitCategoryId.ThermalConductivity, ID = UnitId.BTUInchPerHrSQFtDegF, Metric = false, USCS = true, LongName = "BTU/(h-ft²-°F/in)", ShortName = "BTU/(h-ft²-°F/in)" });
    unitTypes.Add(UnitId.KiloJPerHrMDegC, new Unit() { Category = UnitCategoryId.ThermalConductivity, ID = UnitId.KiloJPerHrMDegC, Metric = true, USCS = false, LongName = "kJ/(h-m-C)", ShortName = "kJ/(h-m-C)" });
    unitTypes.Add(UnitId.WattPerMDegC, new Unit() { Category = UnitCategoryId.ThermalConductivity, ID = UnitId.WattPerMDegC, Metric = true, USCS = false, LongName = "W/(m-C)", ShortName = "W/(m-C)" });
    // Specific heat pairs one USCS BTU unit with one metric joule unit.
    unitTypes.Add(UnitId.BTUPerLbDegF, new Unit() { Category = UnitCategoryId.SpecificHeat, ID = UnitId.BTUPerLbDegF, Metric = false, USCS = true, LongName = "BTU/(lb-°F)", ShortName = "BTU/(lb-°F)" });
    unitTypes.Add(UnitId.JoulPerKgDegC, new Unit() { Category = UnitCategoryId.SpecificHeat, ID = UnitId.JoulPerKgDegC, Metric = true, USCS = false, LongName = "J/(kg-C)", ShortName = "J/(kg-C)" });
    // In heat flux, the two BTU units are USCS and WattPerSQM sets neither flag, so no heat-flux
    // entry is marked metric.
    unitTypes.Add(UnitId.BTUPerSecSQFt, new Unit() { Category = UnitCategoryId.HeatFlux, ID = UnitId.BTUPerSecSQFt, Metric = false, USCS = true, LongName = "BTU/(s-ft²)", ShortName = "BTU/(s-ft²)" });
    unitTypes.Add(UnitId.BTUPerHrSQFt, new Unit() { Category = UnitCategoryId.HeatFlux, ID = UnitId.BTUPerHrSQFt, Metric = false, USCS = true, LongName = "BTU/(h-ft²)", ShortName = "BTU/(h-ft²)" });
    unitTypes.Add(UnitId.WattPerSQM, new Unit() { Category = UnitCategoryId.HeatFlux, ID = UnitId.WattPerSQM, Metric = false, USCS = false, LongName = "W/m²", ShortName = "W/m²" });
    // Joule and BTU are the only HeatEnergy entries, and both set neither flag.
    unitTypes.Add(UnitId.Joul, new Unit() { Category = UnitCategoryId.HeatEnergy, ID = UnitId.Joul, Metric = false, USCS = false, LongName = "Joule", ShortName = "Joule" });
    unitTypes.Add(UnitId.BTU, new Unit() { Category = UnitCategoryId.HeatEnergy, ID = UnitId.BTU, Metric = false, USCS = false, LongName = "BTU", ShortName = "BTU" });
    // JoulePerKg is the only HeatOfHydration entry and JoulePerMole the only ActivationEnergy
    // entry in this table, so within the table neither category has a second unit to pair with.
    unitTypes.Add(UnitId.JoulePerKg, new Unit() { Category = UnitCategoryId.HeatOfHydration, ID = UnitId.JoulePerKg, Metric = true, USCS = false, LongName = "J/Kg", ShortName = "J/Kg" });
    unitTypes.Add(UnitId.JoulePerMole, new Unit() { Category = UnitCategoryId.ActivationEnergy, ID = UnitId.JoulePerMole, Metric = false, USCS = false, LongName = "J/Mole", ShortName = "J/Mole" });
    // DegreesK and DegreesR complete the four absolute temperature scales; neither is flagged.
    unitTypes.Add(UnitId.DegreesK, new Unit() { Category = UnitCategoryId.Temperature, ID = UnitId.DegreesK, Metric = false, USCS = false, LongName = "°K", ShortName = "°K" });
    unitTypes.Add(UnitId.DegreesR, new Unit() { Category = UnitCategoryId.Temperature, ID = UnitId.DegreesR, Metric = false, USCS = false, LongName = "°R", ShortName = "°R" });
    // LBFSub is a second USCS Force unit next to LBF, distinguished from it only by its id and its
    // "slug-ft/s²" label.
    unitTypes.Add(UnitId.LBFSub, new Unit() { Category = UnitCategoryId.Force, ID = UnitId.LBFSub, Metric = false, USCS = true, LongName = "slug-ft/s²", ShortName = "slug-ft/s²" });
    // NewtonSecondPerSQM is the only AbsoluteViscosity entry flagged metric.
    unitTypes.Add(UnitId.NewtonSecondPerSQM, new Unit() { Category = UnitCategoryId.AbsoluteViscosity, ID = UnitId.NewtonSecondPerSQM, Metric = true, USCS = false, LongName = "N-s/m²", ShortName = "N-s/m²" });
    // LBMass is labelled "lb", the same text used inside the lb-based specific-weight labels
    // above, but its category is Mass.
    unitTypes.Add(UnitId.LBMass, new Unit() { Category = UnitCategoryId.Mass, ID = UnitId.LBMass, Metric = false, USCS = true, LongName = "lb", ShortName = "lb" });
    // Surface area pairs the metric SQMetersPerKg with the USCS SQFeetPerLb.
    unitTypes.Add(UnitId.SQMetersPerKg, new Unit() { Category = UnitCategoryId.SurfaceArea, ID = UnitId.SQMetersPerKg, Metric = true, USCS = false, LongName = "m²/kg", ShortName = "m²/kg" });
    unitTypes.Add(UnitId.SQFeetPerLb, new Unit() { Category = UnitCategoryId.SurfaceArea, ID = UnitId.SQFeetPerLb, Metric = false, USCS = true, LongName = "ft²/lb", ShortName = "ft²/lb" });
    // PCCMaturityTempTimeFactor holds four units, two per system, in hour and day forms for
    // Fahrenheit and Celsius.
    unitTypes.Add(UnitId.DegreeFHours, new Unit() { Category = UnitCategoryId.PCCMaturityTempTimeFactor, ID = UnitId.DegreeFHours, Metric = false, USCS = true, LongName = "°F-hr", ShortName = "°F-hr" });
    unitTypes.Add(UnitId.DegreeCHours, new Unit() { Category = UnitCategoryId.PCCMaturityTempTimeFactor, ID = UnitId.DegreeCHours, Metric = true, USCS = false, LongName = "°C-hr", ShortName = "°C-hr" });
    unitTypes.Add(UnitId.DegreeFDays, new Unit() { Category = UnitCategoryId.PCCMaturityTempTimeFactor, ID = UnitId.DegreeFDays, Metric = false, USCS = true, LongName = "°F-day", ShortName = "°F-day" });
    unitTypes.Add(UnitId.DegreeCDays, new Unit() { Category = UnitCategoryId.PCCMaturityTempTimeFactor, ID = UnitId.DegreeCDays, Metric = true, USCS = false, LongName = "°C-day", ShortName = "°C-day" });
    // Percent sets neither flag and is the only Percentage entry.
    unitTypes.Add(UnitId.Percent, new Unit() { Category = UnitCategoryId.Percentage, ID = UnitId.Percent, Metric = false, USCS = false, LongName = "%", ShortName = "%" });
    // Microstrains sets neither flag and shares Strains with StrainsDec, added later.
    unitTypes.Add(UnitId.Microstrains, new Unit() { Category = UnitCategoryId.Strains, ID = UnitId.Microstrains, Metric = false, USCS = false, LongName = "Microstrain", ShortName = "Microstrain" });
    // PSIServiceability uses "PSI" for both names. This differs from the pressure unit's "psi"
    // only by letter case, so a case-insensitive match on names would hit both.
    unitTypes.Add(UnitId.PSIServiceability, new Unit() { Category = UnitCategoryId.Inconvertible, ID = UnitId.PSIServiceability, Metric = false, USCS = false, LongName = "PSI", ShortName = "PSI" });
    // DegreeDec is the only entry in the Undefined category. The plane-angle units near the end
    // use PlaneAngle instead.
    unitTypes.Add(UnitId.DegreeDec, new Unit() { Category = UnitCategoryId.Undefined, ID = UnitId.DegreeDec, Metric = false, USCS = false, LongName = "°", ShortName = "°" });
    unitTypes.Add(UnitId.MeterPerMeter, new Unit() { Category = UnitCategoryId.Slope, ID = UnitId.MeterPerMeter, Metric = true, USCS = false, LongName = "m/m", ShortName = "m/m" });
    // PSDElevation holds five metric entries and four USCS ones, differing in the length units
    // that make up each label.
    unitTypes.Add(UnitId.SQMeterMeterPerCycle, new Unit() { Category = UnitCategoryId.PSDElevation, ID = UnitId.SQMeterMeterPerCycle, Metric = true, USCS = false, LongName = "m²-m/cycle", ShortName = "m²-m/cycle" });
    unitTypes.Add(UnitId.SQCentimeterMeterPerCycle, new Unit() { Category = UnitCategoryId.PSDElevation, ID = UnitId.SQCentimeterMeterPerCycle, Metric = true, USCS = false, LongName = "cm²-m/cycle", ShortName = "cm²-m/cycle" });
    unitTypes.Add(UnitId.SQCentimeterKilometerPerCycle, new Unit() { Category = UnitCategoryId.PSDElevation, ID = UnitId.SQCentimeterKilometerPerCycle, Metric = true, USCS = false, LongName = "cm²-km/cycle", ShortName = "cm²-km/cycle" });
    unitTypes.Add(UnitId.SQMillimeterMeterPerCycle, new Unit() { Category = UnitCategoryId.PSDElevation, ID = UnitId.SQMillimeterMeterPerCycle, Metric = true, USCS = false, LongName = "mm²-m/cycle", ShortName = "mm²-m/cycle" });
    unitTypes.Add(UnitId.SQMillimeterKilometerPerCycle, new Unit() { Category = UnitCategoryId.PSDElevation, ID = UnitId.SQMillimeterKilometerPerCycle, Metric = true, USCS = false, LongName = "mm²-km/cycle", ShortName = "mm²-km/cycle" });
    // The four USCS PSDElevation entries use inches or feet squared per foot or mile per cycle.
    unitTypes.Add(UnitId.SQInchFeetPerCycle, new Unit() { Category = UnitCategoryId.PSDElevation, ID = UnitId.SQInchFeetPerCycle, Metric = false, USCS = true, LongName = "inches²-ft/cycle", ShortName = "inches²-ft/cycle" });
    unitTypes.Add(UnitId.SQInchMilePerCycle, new Unit() { Category = UnitCategoryId.PSDElevation, ID = UnitId.SQInchMilePerCycle, Metric = false, USCS = true, LongName = "inches²-miles/cycle", ShortName = "inches²-miles/cycle" });
    unitTypes.Add(UnitId.SQFeetFeetPerCycle, new Unit() { Category = UnitCategoryId.PSDElevation, ID = UnitId.SQFeetFeetPerCycle, Metric = false, USCS = true, LongName = "ft²-ft/cycle", ShortName = "ft²-ft/cycle" });
    unitTypes.Add(UnitId.SQFeetMilePerCycle, new Unit() { Category = UnitCategoryId.PSDElevation, ID = UnitId.SQFeetMilePerCycle, Metric = false, USCS = true, LongName = "ft²-miles/cycle", ShortName = "ft²-miles/cycle" });
    // PSDSlopeWaveNumber starts here with three metric and two USCS length-per-cycle units.
    // KilometersPerCycle and MilesPerCycle, added further down, join the same category.
    unitTypes.Add(UnitId.MeterPerCycle, new Unit() { Category = UnitCategoryId.PSDSlopeWaveNumber, ID = UnitId.MeterPerCycle, Metric = true, USCS = false, LongName = "m/cycle", ShortName = "m/cycle" });
    unitTypes.Add(UnitId.CentimeterPerCycle, new Unit() { Category = UnitCategoryId.PSDSlopeWaveNumber, ID = UnitId.CentimeterPerCycle, Metric = true, USCS = false, LongName = "cm/cycle", ShortName = "cm/cycle" });
    unitTypes.Add(UnitId.MilimeterPerCycle, new Unit() { Category = UnitCategoryId.PSDSlopeWaveNumber, ID = UnitId.MilimeterPerCycle, Metric = true, USCS = false, LongName = "mm/cycle", ShortName = "mm/cycle" });
    unitTypes.Add(UnitId.InchPerCycle, new Unit() { Category = UnitCategoryId.PSDSlopeWaveNumber, ID = UnitId.InchPerCycle, Metric = false, USCS = true, LongName = "inches/cycle", ShortName = "inches/cycle" });
    unitTypes.Add(UnitId.FeetPerCycle, new Unit() { Category = UnitCategoryId.PSDSlopeWaveNumber, ID = UnitId.FeetPerCycle, Metric = false, USCS = true, LongName = "ft/cycle", ShortName = "ft/cycle" });
    // PSDAcceleration collects the length-per-area-per-cycle labels from here on. It also collects
    // the cycle-per-length units further down, so it is the largest PSD category in the table.
    unitTypes.Add(UnitId.OnePerMeterPerCycle, new Unit() { Category = UnitCategoryId.PSDAcceleration, ID = UnitId.OnePerMeterPerCycle, Metric = true, USCS = false, LongName = "1/m/cycle", ShortName = "1/m/cycle" });
    unitTypes.Add(UnitId.MeterPerSQCentimeterPerCycle, new Unit() { Category = UnitCategoryId.PSDAcceleration, ID = UnitId.MeterPerSQCentimeterPerCycle, Metric = true, USCS = false, LongName = "m/cm²/cycle", ShortName = "m/cm²/cycle" });
    unitTypes.Add(UnitId.KilometerPerSQCentimeterPerCycle, new Unit() { Category = UnitCategoryId.PSDAcceleration, ID = UnitId.KilometerPerSQCentimeterPerCycle, Metric = true, USCS = false, LongName = "km/cm²/cycle", ShortName = "km/cm²/cycle" });
    unitTypes.Add(UnitId.MeterPerSQMilimeterPerCycle, new Unit() { Category = UnitCategoryId.PSDAcceleration, ID = UnitId.MeterPerSQMilimeterPerCycle, Metric = true, USCS = false, LongName = "m/mm²/cycle", ShortName = "m/mm²/cycle" });
    unitTypes.Add(UnitId.KilometerPerSQMilimeterPerCycle, new Unit() { Category = UnitCategoryId.PSDAcceleration, ID = UnitId.KilometerPerSQMilimeterPerCycle, Metric = true, USCS = false, LongName = "km/mm²/cycle", ShortName = "km/mm²/cycle" });
    // The four USCS PSDAcceleration entries pair feet or miles with square inches or square feet.
    unitTypes.Add(UnitId.FeetPerSQInchPerCycle, new Unit() { Category = UnitCategoryId.PSDAcceleration, ID = UnitId.FeetPerSQInchPerCycle, Metric = false, USCS = true, LongName = "ft/inches²/cycle", ShortName = "ft/inches²/cycle" });
    unitTypes.Add(UnitId.MilePerSQInchPerCycle, new Unit() { Category = UnitCategoryId.PSDAcceleration, ID = UnitId.MilePerSQInchPerCycle, Metric = false, USCS = true, LongName = "miles/inches²/cycle", ShortName = "miles/inches²/cycle" });
    unitTypes.Add(UnitId.FeetPerSQFeetPerCycle, new Unit() { Category = UnitCategoryId.PSDAcceleration, ID = UnitId.FeetPerSQFeetPerCycle, Metric = false, USCS = true, LongName = "ft/ft²/cycle", ShortName = "ft/ft²/cycle" });
    unitTypes.Add(UnitId.MilePerSQFeetPerCycle, new Unit() { Category = UnitCategoryId.PSDAcceleration, ID = UnitId.MilePerSQFeetPerCycle, Metric = false, USCS = true, LongName = "miles/feet²/cycle", ShortName = "miles/feet²/cycle" });
    // CyclePerMeter, CyclePerKilometer, CyclePerFeet and CyclePerMile are also filed under
    // PSDAcceleration, with two metric and two USCS entries.
    unitTypes.Add(UnitId.CyclePerMeter, new Unit() { Category = UnitCategoryId.PSDAcceleration, ID = UnitId.CyclePerMeter, Metric = true, USCS = false, LongName = "cycle/m", ShortName = "cycle/m" });
    unitTypes.Add(UnitId.CyclePerKilometer, new Unit() { Category = UnitCategoryId.PSDAcceleration, ID = UnitId.CyclePerKilometer, Metric = true, USCS = false, LongName = "cycle/km", ShortName = "cycle/km" });
    unitTypes.Add(UnitId.CyclePerFeet, new Unit() { Category = UnitCategoryId.PSDAcceleration, ID = UnitId.CyclePerFeet, Metric = false, USCS = true, LongName = "cycle/ft", ShortName = "cycle/ft" });
    unitTypes.Add(UnitId.CyclePerMile, new Unit() { Category = UnitCategoryId.PSDAcceleration, ID = UnitId.CyclePerMile, Metric = false, USCS = true, LongName = "cycle/miles", ShortName = "cycle/miles" });
    // KilometersPerCycle and MilesPerCycle extend PSDSlopeWaveNumber, one per system.
    unitTypes.Add(UnitId.KilometersPerCycle, new Unit() { Category = UnitCategoryId.PSDSlopeWaveNumber, ID = UnitId.KilometersPerCycle, Metric = true, USCS = false, LongName = "km/cycle", ShortName = "km/cycle" });
    unitTypes.Add(UnitId.MilesPerCycle, new Unit() { Category = UnitCategoryId.PSDSlopeWaveNumber, ID = UnitId.MilesPerCycle, Metric = false, USCS = true, LongName = "mile/cycle", ShortName = "mile/cycle" });
    // Three more metric Slope units, each a centimeter or millimeter rise over a meter or
    // kilometer run.
    unitTypes.Add(UnitId.CentimetersPerMeter, new Unit() { Category = UnitCategoryId.Slope, ID = UnitId.CentimetersPerMeter, Metric = true, USCS = false, LongName = "cm/m", ShortName = "cm/m" });
    unitTypes.Add(UnitId.CentimetersPerKilometer, new Unit() { Category = UnitCategoryId.Slope, ID = UnitId.CentimetersPerKilometer, Metric = true, USCS = false, LongName = "cm/km", ShortName = "cm/km" });
    unitTypes.Add(UnitId.MillimetersPerKilometer, new Unit() { Category = UnitCategoryId.Slope, ID = UnitId.MillimetersPerKilometer, Metric = true, USCS = false, LongName = "mm/km", ShortName = "mm/km" });
    unitTypes.Add(UnitId.InchesPerFeet, new Unit() { Category = UnitCategoryId.Slope, ID = UnitId.InchesPerFeet, Metric = false, USCS = true, LongName = "inches/ft", ShortName = "inches/ft" });
    // The cost categories (UnitCostByArea, UnitCostByMass and UnitCostByVolume) all use "$"
    // labels. Their flags follow the area, mass or volume unit in the label.
    unitTypes.Add(UnitId.USDollarPerSQYards, new Unit() { Category = UnitCategoryId.UnitCostByArea, ID = UnitId.USDollarPerSQYards, Metric = false, USCS = true, LongName = "$/yd²", ShortName = "$/yd²" });
    unitTypes.Add(UnitId.USDollarPerSQMeters, new Unit() { Category = UnitCategoryId.UnitCostByArea, ID = UnitId.USDollarPerSQMeters, Metric = true, USCS = false, LongName = "$/m²", ShortName = "$/m²" });
    // MaintenanceRate pairs square yards per day with square meters per day.
    unitTypes.Add(UnitId.SQYardsPerDay, new Unit() { Category = UnitCategoryId.MaintenanceRate, ID = UnitId.SQYardsPerDay, Metric = false, USCS = true, LongName = "yd²/day", ShortName = "yd²/day" });
    unitTypes.Add(UnitId.SQMetersPerDay, new Unit() { Category = UnitCategoryId.MaintenanceRate, ID = UnitId.SQMetersPerDay, Metric = true, USCS = false, LongName = "m²/day", ShortName = "m²/day" });
    // StrainsDec, labelled "strain", shares the Strains category with Microstrains; both set
    // neither flag.
    unitTypes.Add(UnitId.StrainsDec, new Unit() { Category = UnitCategoryId.Strains, ID = UnitId.StrainsDec, Metric = false, USCS = false, LongName = "strain", ShortName = "strain" });
    // EvaporationRate pairs a USCS pound-based rate with a metric kilogram-based one.
    unitTypes.Add(UnitId.PoundPerSQFeetPerHour, new Unit() { Category = UnitCategoryId.EvaporationRate, ID = UnitId.PoundPerSQFeetPerHour, Metric = false, USCS = true, LongName = "lb/ft²/hr", ShortName = "lb/ft²/hr" });
    unitTypes.Add(UnitId.KilogramPerSQMetersPerHour, new Unit() { Category = UnitCategoryId.EvaporationRate, ID = UnitId.KilogramPerSQMetersPerHour, Metric = true, USCS = false, LongName = "kg/m²/hr", ShortName = "kg/m²/hr" });
    // The SpcWt entries are filed under SpecificWeight with the mass-per-volume units near the
    // top. Their labels show pressure per length or lbf per volume. One is USCS pressure-based,
    // three are metric pressure-based and three are USCS force-based.
    unitTypes.Add(UnitId.SpcWtPsiPerInch, new Unit() { Category = UnitCategoryId.SpecificWeight, ID = UnitId.SpcWtPsiPerInch, Metric = false, USCS = true, LongName = "psi/inch", ShortName = "psi/inch" });
    unitTypes.Add(UnitId.SpcWtPaPerMeter, new Unit() { Category = UnitCategoryId.SpecificWeight, ID = UnitId.SpcWtPaPerMeter, Metric = true, USCS = false, LongName = "Pa/m", ShortName = "Pa/m" });
    unitTypes.Add(UnitId.SpcWtMPaPerMeter, new Unit() { Category = UnitCategoryId.SpecificWeight, ID = UnitId.SpcWtMPaPerMeter, Metric = true, USCS = false, LongName = "MPa/m", ShortName = "MPa/m" });
    unitTypes.Add(UnitId.SpcWtKPaPerMeter, new Unit() { Category = UnitCategoryId.SpecificWeight, ID = UnitId.SpcWtKPaPerMeter, Metric = true, USCS = false, LongName = "KPa/m", ShortName = "KPa/m" });
    unitTypes.Add(UnitId.SpcWtLbfPerCUInches, new Unit() { Category = UnitCategoryId.SpecificWeight, ID = UnitId.SpcWtLbfPerCUInches, Metric = false, USCS = true, LongName = "lbf/inch³", ShortName = "lbf/inch³" });
    unitTypes.Add(UnitId.SpcWtLbfPerCUFeet, new Unit() { Category = UnitCategoryId.SpecificWeight, ID = UnitId.SpcWtLbfPerCUFeet, Metric = false, USCS = true, LongName = "lbf/ft³", ShortName = "lbf/ft³" });
    unitTypes.Add(UnitId.SpcWtLbfPerCUYards, new Unit() { Category = UnitCategoryId.SpecificWeight, ID = UnitId.SpcWtLbfPerCUYards, Metric = false, USCS = true, LongName = "lbf/yd³", ShortName = "lbf/yd³" });
    // UnitCostByMass has USDollarPerPound as USCS and USDollarPerKilogram as metric here, and
    // USDollarPerTon, added later, as USCS.
    unitTypes.Add(UnitId.USDollarPerPound, new Unit() { Category = UnitCategoryId.UnitCostByMass, ID = UnitId.USDollarPerPound, Metric = false, USCS = true, LongName = "$/lb", ShortName = "$/lb" });
    unitTypes.Add(UnitId.USDollarPerKilogram, new Unit() { Category = UnitCategoryId.UnitCostByMass, ID = UnitId.USDollarPerKilogram, Metric = true, USCS = false, LongName = "$/kg", ShortName = "$/kg" });
    unitTypes.Add(UnitId.USDollarPerCUYards, new Unit() { Category = UnitCategoryId.UnitCostByVolume, ID = UnitId.USDollarPerCUYards, Metric = false, USCS = true, LongName = "$/yd³", ShortName = "$/yd³" });
    unitTypes.Add(UnitId.USDollarPerCUMeters, new Unit() { Category = UnitCategoryId.UnitCostByVolume, ID = UnitId.USDollarPerCUMeters, Metric = true, USCS = false, LongName = "$/m³", ShortName = "$/m³" });
    // Micron joins the Distance category as a metric unit.
    unitTypes.Add(UnitId.Micron, new Unit() { Category = UnitCategoryId.Distance, ID = UnitId.Micron, Metric = true, USCS = false, LongName = "micron", ShortName = "micron" });
    // MillimetersPerMillimeter and InchesPerInch are dimensionless ratios, each flagged for its
    // own system, and they sit in Slope with the other rise-over-run units.
    unitTypes.Add(UnitId.MillimetersPerMillimeter, new Unit() { Category = UnitCategoryId.Slope, ID = UnitId.MillimetersPerMillimeter, Metric = true, USCS = false, LongName = "mm/mm", ShortName = "mm/mm" });
    unitTypes.Add(UnitId.InchesPerInch, new Unit() { Category = UnitCategoryId.Slope, ID = UnitId.InchesPerInch, Metric = false, USCS = true, LongName = "inch/inch", ShortName = "in/in" });
    // VolumeFraction holds four entries: CUFeetPerCUYards and FLOuncePerCUYards are USCS, and
    // CUMetersPerCUMeters and LiterPerCUMeters are metric.
    unitTypes.Add(UnitId.CUFeetPerCUYards, new Unit() { Category = UnitCategoryId.VolumeFraction, ID = UnitId.CUFeetPerCUYards, Metric = false, USCS = true, LongName = "ft³/yd³", ShortName = "ft³/yd³" });
    unitTypes.Add(UnitId.CUMetersPerCUMeters, new Unit() { Category = UnitCategoryId.VolumeFraction, ID = UnitId.CUMetersPerCUMeters, Metric = true, USCS = false, LongName = "m³/m³", ShortName = "m³/m³" });
    // USDollarPerLiter is a metric UnitCostByVolume entry. USDollarPerFLOunce sets neither flag,
    // so UnitCostByVolume has one USCS, two metric and one unflagged unit.
    unitTypes.Add(UnitId.USDollarPerLiter, new Unit() { Category = UnitCategoryId.UnitCostByVolume, ID = UnitId.USDollarPerLiter, Metric = true, USCS = false, LongName = "$/liter", ShortName = "$/liter" });
    unitTypes.Add(UnitId.USDollarPerFLOunce, new Unit() { Category = UnitCategoryId.UnitCostByVolume, ID = UnitId.USDollarPerFLOunce, Metric = false, USCS = false, LongName = "$/FL oz", ShortName = "$/FL oz" });
    // VolumePerUnitMass holds five entries: two USCS fluid-ounce units (per pound and per hundred
    // pounds) and three metric ones (liter, cc and mL per kilogram).
    unitTypes.Add(UnitId.FLOuncePerLb, new Unit() { Category = UnitCategoryId.VolumePerUnitMass, ID = UnitId.FLOuncePerLb, Metric = false, USCS = true, LongName = "FL oz/lb", ShortName = "FL oz/lb" });
    unitTypes.Add(UnitId.FLOuncePer100Lb, new Unit() { Category = UnitCategoryId.VolumePerUnitMass, ID = UnitId.FLOuncePer100Lb, Metric = false, USCS = true, LongName = "FL oz/100 lb", ShortName = "FL oz/100 lb" });
    unitTypes.Add(UnitId.LiterPerKg, new Unit() { Category = UnitCategoryId.VolumePerUnitMass, ID = UnitId.LiterPerKg, Metric = true, USCS = false, LongName = "liter/kg", ShortName = "liter/kg" });
    unitTypes.Add(UnitId.LiterPerCUMeters, new Unit() { Category = UnitCategoryId.VolumeFraction, ID = UnitId.LiterPerCUMeters, Metric = true, USCS = false, LongName = "liter/m³", ShortName = "liter/m³" });
    unitTypes.Add(UnitId.FLOuncePerCUYards, new Unit() { Category = UnitCategoryId.VolumeFraction, ID = UnitId.FLOuncePerCUYards, Metric = false, USCS = true, LongName = "FL oz/yd³", ShortName = "FL oz/yd³" });
    unitTypes.Add(UnitId.CCPerKg, new Unit() { Category = UnitCategoryId.VolumePerUnitMass, ID = UnitId.CCPerKg, Metric = true, USCS = false, LongName = "cc/kg", ShortName = "cc/kg" });
    // Coulomb is the only Charge entry and is flagged metric.
    unitTypes.Add(UnitId.Coulomb, new Unit() { Category = UnitCategoryId.Charge, ID = UnitId.Coulomb, Metric = true, USCS = false, LongName = "Coulomb", ShortName = "Coulomb" });
    unitTypes.Add(UnitId.mLPerKg, new Unit() { Category = UnitCategoryId.VolumePerUnitMass, ID = UnitId.mLPerKg, Metric = true, USCS = false, LongName = "mL/kg", ShortName = "mL/kg" });
    // Bleeding pairs the metric kg/m² with the USCS lb/yd².
    unitTypes.Add(UnitId.KgPerSQMeter, new Unit() { Category = UnitCategoryId.Bleeding, ID = UnitId.KgPerSQMeter, Metric = true, USCS = false, LongName = "kg/m²", ShortName = "kg/m²" });
    unitTypes.Add(UnitId.PoundPerSQYard, new Unit() { Category = UnitCategoryId.Bleeding, ID = UnitId.PoundPerSQYard, Metric = false, USCS = true, LongName = "lb/yd²", ShortName = "lb/yd²" });
    unitTypes.Add(UnitId.USDollarPerTon, new Unit() { Category = UnitCategoryId.UnitCostByMass, ID = UnitId.USDollarPerTon, Metric = false, USCS = true, LongName = "$/ton", ShortName = "$/ton" });
    // The two frequency units set neither flag; only the id and the names separate Hz from
    // vibrations per minute.
    unitTypes.Add(UnitId.FreqHertz, new Unit() { Category = UnitCategoryId.TemporalFrequencies, ID = UnitId.FreqHertz, Metric = false, USCS = false, LongName = "Hertz", ShortName = "Hz" });
    unitTypes.Add(UnitId.FreqVPM, new Unit() { Category = UnitCategoryId.TemporalFrequencies, ID = UnitId.FreqVPM, Metric = false, USCS = false, LongName = "vibrations/minute", ShortName = "vpm" });
    // MegaNewtonPerSQMeters joins Pressure as a metric unit, beside Pa, kPa and MPa.
    unitTypes.Add(UnitId.MegaNewtonPerSQMeters, new Unit() { Category = UnitCategoryId.Pressure, ID = UnitId.MegaNewtonPerSQMeters, Metric = true, USCS = false, LongName = "MN/m²", ShortName = "MN/m²" });
    // TranslationalStiffness has three metric newton-based entries here and four USCS lbf-based
    // ones, counting the kilo and mega forms added a few lines below.
    unitTypes.Add(UnitId.MegaNewtonPerMeter, new Unit() { Category = UnitCategoryId.TranslationalStiffness, ID = UnitId.MegaNewtonPerMeter, Metric = true, USCS = false, LongName = "MN/m", ShortName = "MN/m" });
    unitTypes.Add(UnitId.NewtonPerMeter, new Unit() { Category = UnitCategoryId.TranslationalStiffness, ID = UnitId.NewtonPerMeter, Metric = true, USCS = false, LongName = "N/m", ShortName = "N/m" });
    unitTypes.Add(UnitId.NewtonPerMiliMeter, new Unit() { Category = UnitCategoryId.TranslationalStiffness, ID = UnitId.NewtonPerMiliMeter, Metric = true, USCS = false, LongName = "N/mm", ShortName = "N/mm" });
    unitTypes.Add(UnitId.LbfPerFoot, new Unit() { Category = UnitCategoryId.TranslationalStiffness, ID = UnitId.LbfPerFoot, Metric = false, USCS = true, LongName = "lbf/ft", ShortName = "lbf/ft" });
    unitTypes.Add(UnitId.LbfPerInch, new Unit() { Category = UnitCategoryId.TranslationalStiffness, ID = UnitId.LbfPerInch, Metric = false, USCS = true, LongName = "lbf/inch", ShortName = "lbf/inch" });
    // The TempDiff entries reuse the short names °C, °F, °K and °R of the absolute Temperature
    // units. Only the LongName, which spells out the scale, and the id tell a difference from an
    // absolute reading. As with the absolute scales, only C is metric and only F is USCS.
    unitTypes.Add(UnitId.TempDiffC, new Unit() { Category = UnitCategoryId.TemperatureDifferential, ID = UnitId.TempDiffC, Metric = true, USCS = false, LongName = "°Celsius", ShortName = "°C" });
    unitTypes.Add(UnitId.TempDiffF, new Unit() { Category = UnitCategoryId.TemperatureDifferential, ID = UnitId.TempDiffF, Metric = false, USCS = true, LongName = "°Fahrenheit", ShortName = "°F" });
    unitTypes.Add(UnitId.TempDiffK, new Unit() { Category = UnitCategoryId.TemperatureDifferential, ID = UnitId.TempDiffK, Metric = false, USCS = false, LongName = "°Kelvin", ShortName = "°K" });
    unitTypes.Add(UnitId.TempDiffR, new Unit() { Category = UnitCategoryId.TemperatureDifferential, ID = UnitId.TempDiffR, Metric = false, USCS = false, LongName = "°Rankine", ShortName = "°R" });
    // KiloLbfPerInch and MegaLbfPerInch are USCS TranslationalStiffness entries alongside
    // LbfPerFoot and LbfPerInch.
    unitTypes.Add(UnitId.KiloLbfPerInch, new Unit() { Category = UnitCategoryId.TranslationalStiffness, ID = UnitId.KiloLbfPerInch, Metric = false, USCS = true, LongName = "kilo-lbf/in", ShortName = "kilo-lbf/in" });
    unitTypes.Add(UnitId.MegaLbfPerInch, new Unit() { Category = UnitCategoryId.TranslationalStiffness, ID = UnitId.MegaLbfPerInch, Metric = false, USCS = true, LongName = "mega-lbf/in", ShortName = "mega-lbf/in" });
    // MeterPerMin is a metric Velocity unit added apart from the other velocities.
    unitTypes.Add(UnitId.MeterPerMin, new Unit() { Category = UnitCategoryId.Velocity, ID = UnitId.MeterPerMin, Metric = true, USCS = false, LongName = "m/min", ShortName = "m/min" });
    // USFeet reuses the short name "ft" from Feet, so a display that shows only ShortName cannot
    // tell them apart. LongName or the id must be used to tell them apart.
    unitTypes.Add(UnitId.USFeet, new Unit() { Category = UnitCategoryId.Distance, ID = UnitId.USFeet, Metric = false, USCS = true, LongName = "US Survey Feet", ShortName = "ft" });
    // Both plane-angle units set neither flag and form their own PlaneAngle category, separate
    // from DegreeDec in Undefined.
    unitTypes.Add(UnitId.PlaneAngleDegrees, new Unit() { Category = UnitCategoryId.PlaneAngle, ID = UnitId.PlaneAngleDegrees, Metric = false, USCS = false, LongName = "Degrees", ShortName = "deg" });
    unitTypes.Add(UnitId.PlaneAngleRadians, new Unit() { Category = UnitCategoryId.PlaneAngle, ID = UnitId.PlaneAngleRadians, Metric = false, USCS = false, LongName = "Radians", ShortName = "rad" });
    // The four strain-per-length units are filed under the None category, the same id the None
    // unit uses, so grouping by Category puts them together with it. Each still sets exactly one
    // system flag.
    unitTypes.Add(UnitId.StrainsPerInch, new Unit() { Category = UnitCategoryId.None, ID = UnitId.StrainsPerInch, Metric = false, USCS = true, LongName = "strain/in", ShortName = "strain/in" });
    unitTypes.Add(UnitId.StrainsPerCentimeter, new Unit() { Category = UnitCategoryId.None, ID = UnitId.StrainsPerCentimeter, Metric = true, USCS = false, LongName = "strain/cm", ShortName = "strain/cm" });
    unitTypes.Add(UnitId.MicrostrainsPerInch, new Unit() { Category = UnitCategoryId.None, ID = UnitId.MicrostrainsPerInch, Metric = false, USCS = true, LongName = "microstrain/in", ShortName = "microstrain/in" });
    unitTypes.Add(UnitId.MicrostrainsPerCentimeter, new Unit() { Category = UnitCategoryId.None, ID = UnitId.MicrostrainsPerCentimeter, Metric = true, USCS = false, LongName = "microstrain/cm", ShortName = "microstrain/cm" });

    // Nothing is cached: each call rebuilds all 192 entries and returns a dictionary that the
    // caller alone holds.
    return unitTypes;
  }
}
