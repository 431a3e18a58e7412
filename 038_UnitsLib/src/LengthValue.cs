/*
 * Pairs a length with its unit, both fixed at construction, and converts on request through
 * UnitConverter's meters-based factor; for example, 3 Feet read in Inches gives 36.
 */
using System;

namespace UnitsLib
{
    public class LengthValue
    {
        public LengthUnits Unit
        {
            get;
            private set;
        }

        public double Value
        {
            get;
            private set;
        }

        public LengthValue( double v, LengthUnits u )
        {
            Unit = u;
            Value = v;
        }

        public double ValueIn(LengthUnits unit)
        {
            return UnitConverter.Convert(Value, Unit, unit);
        }
    }
}
