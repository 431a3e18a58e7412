namespace LORDATIX.Units.Categories
{
    /// <summary>
    /// UnitCategory of type Mass
    /// </summary>
    public sealed class Mass : UnitCategory
    {
        #region PRIVATE STATIC FIELDS

        /// <summary>
        /// Standard gravity in m/s². The feet value is the same acceleration divided by 0.3048 m
        /// per foot, which gives 32.174 ft/s².
        /// </summary>
        internal const double StandardGravityMeters = 9.80665;
        /// <summary>
        /// This holds the same number as SlugToPound. A slug is the mass that one pound-force
        /// accelerates at 1 ft/s², so one slug equals g (in ft/s²) pound-masses.
        /// </summary>
        internal const double StandardGravityFeet = 32.17404855643044;

        /// <summary>
        /// Multiplying a value in the first unit by a factor gives the value in the second unit;
        /// for example, 10 lb times 0.45359237 gives 4.5359237 kg. Ton here means 2000 lb, so
        /// PoundToTon is 1/2000.
        /// </summary>
        internal const double PoundToKilogram = 0.45359237;
        internal const double PoundToTon = 0.0005;
        internal const double PoundToMetricTonne = 0.00045359237000000004;
        internal const double PoundToSlug = 0.031080950171567256;

        /// <summary>
        /// These are the reciprocals of the pound factors: 1/0.45359237 gives 2.2046226 lb per kg.
        /// Dividing that by 2000 gives the kilogram-to-ton factor, 0.0011023.
        /// </summary>
        internal const double KilogramToPound = 2.2046226218487757;
        internal const double KilogramToSlug = 0.06852176585679176;
        internal const double KilogramToTon = 0.001102311310924388;
        internal const double KilogramToMetricTonne = 0.001;

        /// <summary>
        /// The tonne factors are the kilogram factors times 1000; for example, 2.2046226 lb per kg
        /// gives 2204.6226 lb per tonne.
        /// </summary>
        internal const double MetricTonneToKilogram = 1000;
        internal const double MetricTonneToPound = 2204.6226218487755;
        internal const double MetricTonneToSlug = 68.52176585679176;
        internal const double MetricTonneToTon = 1.1023113109243878;

        /// <summary>
        /// The slug factors start from 32.174 lb per slug. Multiplying by 0.45359237 gives 14.5939
        /// kg, and dividing by 2000 gives 0.016087 ton.
        /// </summary>
        internal const double SlugToPound = 32.17404855643044;
        internal const double SlugToTon = 0.01608702427821522;
        internal const double SlugToKilogram = 14.593902937206364;
        internal const double SlugToMetricTonne = 0.014593902937206363;

        /// <summary>
        /// 2000 lb times 0.45359237 gives 907.18474 kg per ton, and 2000 divided by 32.174 gives
        /// 62.16 slugs per ton.
        /// </summary>
        internal const double TonToKilogram = 907.18474;
        internal const double TonToMetricTonne = 0.90718474;
        internal const double TonToPound = 2000;
        internal const double TonToSlug = 62.16190034313451;

        #endregion
        /// <summary>
        /// Creates a UnitCategoty
        /// </summary>
        internal Mass() : base(UnitCategoryId.Mass, "Mass") { }

        /// <summary>
        /// This function returns the scale factor used to convert from one mass unit to another
        /// </summary>
        /// <param name="aiOldUnit">The "From" unit</param>
        /// <param name="aiNewUnit">The "To" unit</param>
        /// <returns>The value (if the parameters are valid UnitIds) or -1 (if the parameters are not valid UnitIds)</returns>
        protected override double CalculateScaleFactorDouble(UnitId aiOldUnit, UnitId aiNewUnit)
        {
            // Because the result starts at -1, any pair not matched below returns -1. That
            // includes converting a unit to itself and any unit outside Pound, Kilogram,
            // MetricTonne, Slug and Ton, so callers must read -1 as "no factor".
            var lrRawScaleFactor = -1.0;

            // Pound to
            if(aiOldUnit == UnitId.LBMass && aiNewUnit == UnitId.Kilogram)
            {
                lrRawScaleFactor = PoundToKilogram;
            }
            else if(aiOldUnit == UnitId.LBMass && aiNewUnit == UnitId.MetricTonne)
            {
                lrRawScaleFactor = PoundToMetricTonne;
            }
            else if(aiOldUnit == UnitId.LBMass && aiNewUnit == UnitId.Slug)
            {
                lrRawScaleFactor = PoundToSlug;
            }
            else if(aiOldUnit == UnitId.LBMass && aiNewUnit == UnitId.Ton)
            {
                lrRawScaleFactor = PoundToTon;
            }

                // Kilogram to...
            else if(aiOldUnit == UnitId.Kilogram && aiNewUnit == UnitId.LBMass)
            {
                lrRawScaleFactor = KilogramToPound;
            }
            else if(aiOldUnit == UnitId.Kilogram && aiNewUnit == UnitId.MetricTonne)
            {
                lrRawScaleFactor = KilogramToMetricTonne;
            }
            else if(aiOldUnit == UnitId.Kilogram && aiNewUnit == UnitId.Slug)
            {
                lrRawScaleFactor = KilogramToSlug;
            }
            else if(aiOldUnit == UnitId.Kilogram && aiNewUnit == UnitId.Ton)
            {
                lrRawScaleFactor = KilogramToTon;
            }

                // Metric Tonnes to...
            else if(aiOldUnit == UnitId.MetricTonne && aiNewUnit == UnitId.Kilogram)
            {
                lrRawScaleFactor = MetricTonneToKilogram;
            }
            else if(aiOldUnit == UnitId.MetricTonne && aiNewUnit == UnitId.LBMass)
            {
                lrRawScaleFactor = MetricTonneToPound;
            }
            else if(aiOldUnit == UnitId.MetricTonne && aiNewUnit == UnitId.Slug)
            {
                lrRawScaleFactor = MetricTonneToSlug;
            }
            else if(aiOldUnit == UnitId.MetricTonne && aiNewUnit == UnitId.Ton)
            {
                lrRawScaleFactor = MetricTonneToTon;
            }

                // Slugs to...
            else if(aiOldUnit == UnitId.Slug && aiNewUnit == UnitId.Kilogram)
            {
                lrRawScaleFactor = SlugToKilogram;
            }
            else if(aiOldUnit == UnitId.Slug && aiNewUnit == UnitId.LBMass)
            {
                // This branch reads the gravity constant, which holds the same number as
                // SlugToPound, so the result agrees with the reverse pound-to-slug factor.
                lrRawScaleFactor = StandardGravityFeet;
            }
            else if(aiOldUnit == UnitId.Slug && aiNewUnit == UnitId.MetricTonne)
            {
                lrRawScaleFactor = SlugToMetricTonne;
            }
            else if(aiOldUnit == UnitId.Slug && aiNewUnit == UnitId.Ton)
            {
                lrRawScaleFactor = SlugToTon;
            }

                // Tons to...
            else if(aiOldUnit == UnitId.Ton && aiNewUnit == UnitId.Kilogram)
            {
                lrRawScaleFactor = TonToKilogram;
            }
            else if(aiOldUnit == UnitId.Ton && aiNewUnit == UnitId.LBMass)
            {
                lrRawScaleFactor = TonToPound;
            }
            else if(aiOldUnit == UnitId.Ton && aiNewUnit == UnitId.MetricTonne)
            {
                lrRawScaleFactor = TonToMetricTonne;
            }
            else if(aiOldUnit == UnitId.Ton && aiNewUnit == UnitId.Slug)
            {
                lrRawScaleFactor = TonToSlug;
            }
            // At most one branch sets the value, since each branch tests a distinct ordered pair
            // of units.
            return lrRawScaleFactor;
        }

        /// <summary>
        /// This narrows the double factor to float, which keeps about seven significant digits. The
        /// -1 "no factor" result survives the cast exactly.
        /// </summary>
        protected override float CalculateScaleFactorSingle(UnitId aiOldUnit, UnitId aiNewUnit)
        {
            return (float)CalculateScaleFactorDouble(aiOldUnit, aiNewUnit);
        }
    }
}
