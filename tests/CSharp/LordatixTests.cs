using System;
using System.Collections.Generic;
using System.IO;
using System.Threading.Tasks;
using LORDATIX;
using LORDATIX.Geometry;
using LORDATIX.Units;
using Xunit;

namespace ZaldaTix.Tests
{
    /// <summary>
    /// Tests of the LORDATIX core (031): unit conversion, path geometry, the event log and stream copies.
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

        [Fact]
        public void ARepeatedPathPointAddsNoLength()
        {
            Assert.Equal(4.0, GeometryUtils.DistanceOnPath(new double[] { 0, 0, 10 }, new double[] { 0, 0, 0 }, 4, 3), 10);
        }

        [Fact]
        public void APathOfOnePointSnapsToItWithinTheTolerance()
        {
            var loInfo = GeometryUtils.CoordinateOnPath(new ArrayCoordinateSequenceDouble(new[] { 5.0 }, new[] { 7.0 }), 1.0, 2.0);

            Assert.Equal(new PointD(5, 7), loInfo.Point);
            Assert.True(double.IsNaN(loInfo.Angle));
        }

        [Fact]
        public void ALogOverItsSizeLimitIsOpenedAgain()
        {
            // The program opens its log at every start; the log grows past the trim size of
            // 400000 bytes with the entries it writes itself.
            string lsFile = Path.Combine(Path.GetTempPath(), Guid.NewGuid() + ".log");
            var loLogger = new EventLogger(lsFile);
            for (int i = 0; i < 30; i++)
            {
                loLogger.AddTrace("Test", "Start", new string('p', 10000));
            }
            Assert.True(new FileInfo(lsFile).Length > 400000);

            Assert.True(Task.Run(() => new EventLogger(lsFile)).Wait(10000), "the logger did not open the file");
            File.Delete(lsFile);
        }

        [Fact]
        public void AStreamShorterThanTheLengthAskedIsCopiedAsFarAsItGoes()
        {
            var loTarget = new MemoryStream();

            Assert.True(Task.Run(() => Utility.StreamCopy(new MemoryStream(new byte[10]), loTarget, 20)).Wait(10000), "the copy did not end");
            Assert.Equal(10, loTarget.Length);
        }
    }
}
