/*
 * Identifies a measurement unit by a fixed integer. Every member's value is written out, so
 * reordering members leaves the values unchanged. The regions only group lines of source and have
 * no effect at run time. Temperature and Mass each appear as a region more than once, and several
 * units sit outside any region.
 */
namespace LORDATIX.Units
{
	public enum eUnit
	{
		/// <summary>
		/// Zero, so an uninitialized eUnit field reads as None.
		/// </summary>
		None = 0,

		#region Distance Units
		Inches = 1,

		Feet = 2,

		Yards = 3,

		Miles = 4,

		Millimeters = 5,

		Centimeters = 6,

		Meters = 7,

		Kilometers = 8,
		#endregion

		#region Mass Units
		PCI = 9,

		PCF = 10,

		PCY = 11,

		TonPerCUY = 12,

		KGPerCUM = 13,

		GramPerCUCM = 14,

		MetricTonPerCUM = 15,
		#endregion

		#region Pressure
		PSI = 16,

		PSF = 17,

		Pa = 18,

		KiloPa = 19,

		MegaPa = 20,
		#endregion

		#region Force
		LBF = 21,

		Kilogram = 22,

		Newton = 23,
		#endregion

		#region Velocity
		FeetPerSec = 24,

		FeetPerMin = 25,

		KPH = 26,

		MetersPerSec = 27,

		MPH = 28,
		#endregion

		#region Area
		SQInches = 29,

		SQFeet = 30,

		SQYards = 31,

		SQMeters = 32,
		#endregion

		#region Temperature
		/// <summary>
		/// Values follow no category order: DegreesC is 33 and DegreesF is 35, with Slug between
		/// them, so a range of values does not pick out one kind of unit.
		/// </summary>
		DegreesC = 33,
		#endregion

		#region Mass
		Slug = 34,
		#endregion

		#region Temperature
		DegreesF = 35,
		#endregion

		#region Time
		Seconds = 36,

		Minutes = 37,

		Hours = 38,

		Days = 39,
		#endregion

		#region Mass
		Ton = 40,

		MetricTonne = 41,
		#endregion

		Years = 42,

		#region Volume
		CUInches = 43,

		CUFeet = 44,

		CUYards = 45,

		CUCentimeters = 46,

		CUMeters = 47,

		Gallons = 48,

		Liters = 49,
		#endregion

		#region Strains
		MicrostrainsPerF = 50,

		MicrostrainsPerC = 51,
		#endregion

		/// <summary>
		/// Members outside a region are ordinary values like any other.
		/// </summary>
		SQFtPer1000SQFt = 52,

		FtPer500Ft = 53,

		KiloNewton = 54,

		KIP = 55,

		InchesPerMile = 56,

		#region Distance
		MetersPerKM = 57,
		#endregion

		WattHourPerSQMeter = 58,

		MillimeterPerMeter = 59,

		KSI = 60,

		BTUPerSQFeet = 61,

		Poise = 62,

		#region Dynamic Viscosity
		PascalsSecond = 63,
		
		SlugPerFeetPerSecond = 64,

		CP = 65,
		#endregion

		#region Unit Ratio
		/// <summary>
		/// 66 is unused, so the sequence jumps from 65 to 67.
		/// </summary>
		FeetPerFoot = 67,

		FeetPerMile = 68,

		Acre = 69,
		#endregion

		Metric = 70,

		USCS = 71,

		BTUPerHrFtDegF = 72,

		Mils = 73,

		BTUInchPerHrSQFtDegF = 74,

		KiloJPerHrMDegC = 75,

		WattPerMDegC = 76,

		BTUPerLbDegF = 77,

		JoulPerKgDegC = 78,

		BTUPerSecSQFt = 79,

		BTUPerHrSQFt = 80,

		WattPerSQM = 81,

		Joul = 82,

		BTU = 83,

		JoulePerKg = 84,

		JoulePerMole = 85,

		DegreesK = 86,

		DegreesR = 87,

		/// <summary>
		/// 88 is unused.
		/// </summary>
		LBFSub = 89,

		NewtonSecondPerSQM = 90,

		LBMass = 91,

		SQMetersPerKg = 92,

		SQFeetPerLb = 93,

		DegreeFHours = 94,

		DegreeCHours = 95,

		DegreeFDays = 96,

		DegreeCDays = 97,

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
		/// 108 and 109 are unused.
		/// </summary>
		SQInchFeetPerCycle = 110,

		SQInchMilePerCycle = 111,

		SQFeetFeetPerCycle = 112,

		SQFeetMilePerCycle = 113,

		MeterPerCycle = 114,

		CentimeterPerCycle = 115,

		MilimeterPerCycle = 116,

		/// <summary>
		/// 117 is unused.
		/// </summary>
		InchPerCycle = 118,

		FeetPerCycle = 119,

		OnePerMeterPerCycle = 120,

		MeterPerSQCentimeterPerCycle = 121,

		KilometerPerSQCentimeterPerCycle = 122,

		MeterPerSQMilimeterPerCycle = 123,

		KilometerPerSQMilimeterPerCycle = 124,

		/// <summary>
		/// 125 and 126 are unused.
		/// </summary>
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

		/// <summary>
		/// 137 through 147 are unused, so this member is 148.
		/// </summary>
		CentimetersPerMeter = 148,

		CentimetersPerKilometer = 149,

		MillimetersPerKilometer = 150,

		/// <summary>
		/// 151 and 152 are unused.
		/// </summary>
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

		KiloLbfPerInch  = 202,

		MegaLbfPerInch  = 203,

		/// <summary>
		/// 204 through 209 are unused.
		/// </summary>
		MeterPerMin  = 210,

		USFeet  = 211,

		PlaneAngleDegrees = 212,

		PlaneAngleRadians = 213,

		StrainsPerInch = 214,

		StrainsPerCentimeter = 215,

		MicrostrainsPerInch = 216,

		MicrostrainsPerCentimeter = 217,

		MicrostrainsPerMeter = 218,

		/// <summary>
		/// The highest value is 219; C# accepts two members with the same value without error, so a
		/// new member needs a number that no other member uses.
		/// </summary>
		MicrostrainsPerMillimeter = 219
	}
}
