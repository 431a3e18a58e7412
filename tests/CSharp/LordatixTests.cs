using System.Collections.Generic;
using LORDATIX;
using LORDATIX.Geometry;
using LORDATIX.Units;
using Xunit;

namespace ZaldaTix.Tests
{
    /// <summary>
    /// Tests of the LORDATIX core (031): unit conversion and path geometry.
    /// </summary>
    public class LordatixTests
    {
        [Fact]
        public void ConvertsBetweenMetricAndUSUnitsAndFormatsTheUnit()
        {
            Assert.True(UnitConversion.ConvertScalar(1000.0, out double lfFeet, eUnit.Meters, eUnit.Feet));
            Assert.Equal(3280.839895, lfFeet, 6);

            var lafValues = new float[] { 25.4f, -50.8f };
            Assert.True(UnitConversion.ConvertArray(lafValues, eUnit.Millimeters, eUnit.Inches));
            Assert.Equal(1.0, lafValues[0], 5);
            Assert.Equal(-2.0, lafValues[1], 5);

            // Temperatures have their own zero points, so they do not convert by a factor.
            Assert.True(UnitConversion.ConvertScalar(212.0, out double lfCelsius, eUnit.DegreesF, eUnit.DegreesC));
            Assert.Equal(100.0, lfCelsius, 10);

            Assert.Equal(" (in)", UnitConversion.Units[eUnit.Inches].ToString(UnitFormat.ShortNameSpaceAndParantheses));
        }

        [Fact]
        public void AnUnknownUnitIsRefused()
        {
            Assert.Equal(eUnit.None, Unit.FromString("furlong"));
            Assert.Throws<KeyNotFoundException>(() => UnitConversion.Units[(eUnit)999]);
            // Units of different categories do not convert.
            Assert.False(UnitConversion.ConvertScalar(1.0, out double _, eUnit.Meters, eUnit.PSI));
        }

        [Fact]
        public void FindsTheClosestPointOnAPath()
        {
            var loStats = GeometryUtils.ClosestSegmentToPoint(13, 4, new double[] { 0, 10, 20 }, new double[] { 0, 0, 0 }, false);

            Assert.Equal(1, loStats.StartIndex);
            Assert.Equal(new PointD(13, 0), loStats.ClosestPointStats.Intersection);
            Assert.Equal(4.0, loStats.ClosestPointStats.Distance, 10);
            Assert.Equal(3.0, loStats.IntersectionDistanceFromStart, 5);
        }
    }
}
