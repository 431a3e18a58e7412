using System;

namespace LORDATIX.Units.Categories
{
    /// <summary>
    /// UnitCategory of type Maturity.
    /// </summary>
    public sealed class Maturity : UnitCategory
    {
        /// <summary>
        /// A Fahrenheit degree is 5/9 of a Celsius degree. Temperature-time factors are temperature
        /// differences, so only this ratio applies and the 32° offset does not. For example, 100
        /// °C·h converts to 180 °F·h.
        /// </summary>
        private const float cfDeltaCtoF = 1.8f;
        /// <summary>
        /// Computed in float precision, so this is about 0.5555556 rather than the exact 5/9.
        /// </summary>
        private const float cfDeltaFtoC = (1/1.8f);
        internal Maturity() : base(UnitCategoryId.PCCMaturityTempTimeFactor, "PCC Maturity Temp-Time Factor"){}

        /// <summary>
        /// This function returns the scale factor used to convert from one maturity unit to another
        /// </summary>
        /// <param name="aiOldUnit">The "From" unit</param>
        /// <param name="aiNewUnit">The "To" unit</param>
        /// <returns>The value, or 0 if the units are not a supported pair.</returns>
        protected override double CalculateScaleFactorDouble(UnitId aiOldUnit, UnitId aiNewUnit)
        {
            if(aiOldUnit == UnitId.DegreeFHours && aiNewUnit == UnitId.DegreeCHours)
            {
                // The double result widens the float constant, so it keeps float precision and
                // does not equal 1/1.8 computed in double.
                return Convert.ToDouble(cfDeltaFtoC);
            }
            if(aiOldUnit == UnitId.DegreeCHours && aiNewUnit == UnitId.DegreeFHours)
            {
                return Convert.ToDouble(cfDeltaCtoF);
            }
            // This category reports 0 for an unsupported pair, while Mass reports -1. Callers that
            // check for a sentinel must know which category they are using.
            return 0.0;
        }

        protected override float CalculateScaleFactorSingle(UnitId aiOldUnit, UnitId aiNewUnit)
        {
            if(aiOldUnit == UnitId.DegreeFHours && aiNewUnit == UnitId.DegreeCHours)
            {
                return cfDeltaFtoC;
            }
            else if(aiOldUnit == UnitId.DegreeCHours && aiNewUnit == UnitId.DegreeFHours)
            {
                return cfDeltaCtoF;
            }

            return 0f;
        }
    }
}
