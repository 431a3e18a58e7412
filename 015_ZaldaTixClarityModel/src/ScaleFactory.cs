/*
 * Creates Scale instances that all share one UnitConversion, so callers supply only the interval,
 * its unit, and the options that hold the saved position.
 */
using ZaldaTix.Clarity.Model.Options;
using LORDATIX.Units;

namespace ZaldaTix.Clarity.Model
{
    public class ScaleFactory
    {
        private readonly UnitConversion _unitConversion;

        public ScaleFactory(UnitConversion unitConversion)
        {
            _unitConversion = unitConversion;
        }

        public Scale Create(
            float interval,
            UnitId intervalUnit,
            ScaleOptions scaleOptions)
        {
            return new Scale(interval, intervalUnit, scaleOptions, _unitConversion);
        }
    }
}
