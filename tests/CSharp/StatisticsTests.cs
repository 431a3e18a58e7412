using System;
using System.Linq;
using Analysis.Filter;
using Analysis.Interpolation;
using Analysis.Statistics;
using Xunit;

namespace ZaldaTix.Tests
{
    /// <summary>
    /// Tests of 004_AnalysisFilter and 006_AnalysisStatistics (statistics and interpolation).
    /// </summary>
    public class StatisticsTests
    {
        private const double Spacing = 0.25; // ft between samples

        private static double[] Wave(int n, double wavelengthFt, double amplitude, double offset = 0)
        {
            return Enumerable.Range(0, n).Select(i => offset + amplitude * Math.Sin(2 * Math.PI * i * Spacing / wavelengthFt)).ToArray();
        }

        private static double MaxAbs(double[] v, int from, int to)
        {
            return v.Skip(from).Take(to - from).Max(x => Math.Abs(x));
        }

        [Fact]
        public void ColumnStatisticsUseOnlyTheRowsThatReachEachColumn()
        {
            double[][] table = { new double[] { 2, 10 }, new double[] { 4, 20 }, new double[] { 6 } };

            Assert.Equal(new[] { 4.0, 15.0 }, Utilities.AverageOfColumns(table));
            double[] population = Utilities.PopulationStdDevOfColumns(table);
            Assert.Equal(Math.Sqrt(8.0 / 3), population[0], 10);
            Assert.Equal(5.0, population[1], 10);
            double[] sample = Utilities.SampleStdDevOfColumns(table);
            Assert.Equal(2.0, sample[0], 10);
            Assert.Equal(Math.Sqrt(50.0), sample[1], 10);
        }

        [Fact]
        public void ButterworthSplitsShortAndLongWaves()
        {
            double[] shortWave = Wave(4000, 5, 1);
            double[] longWave = Wave(4000, 400, 10, 3);
            double[] profile = shortWave.Zip(longWave, (a, b) => a + b).ToArray();

            double[] highPassed = Butterworth.HighPassCopy(50, Spacing, profile);
            double[] lowPassed = Butterworth.LowPassCopy(50, Spacing, profile);

            // zero phase: away from the ends each output follows its own wave in place
            double[] highError = highPassed.Zip(shortWave, (a, b) => a - b).ToArray();
            double[] lowError = lowPassed.Zip(longWave, (a, b) => a - b).ToArray();
            Assert.True(MaxAbs(highError, 1000, 3000) < 0.1);
            Assert.True(MaxAbs(lowError, 1000, 3000) < 0.1);
        }

        [Fact]
        public void LegacyFiltersRemoveOffsetAndShortWaves()
        {
            // the legacy filters take samples per foot and a cut-off wavelength in feet, and
            // ForwardFilter works in place
            double[] shortWave = Wave(4000, 5, 1);

            double[] high = new HighPassLegacy(1 / Spacing, 100).ForwardFilter(Wave(4000, 5, 1, 7));
            Assert.True(MaxAbs(high.Zip(shortWave, (a, b) => a - b).ToArray(), 3000, 4000) < 0.2);

            double[] low = new LowPassLegacy(1 / Spacing, 50).ForwardFilter(Wave(4000, 5, 1, 7));
            Assert.True(MaxAbs(low.Select(v => v - 7).ToArray(), 3000, 4000) < 0.01);

            // the band keeps a 200 ft wave and drops the 5 ft wave
            double[] band = Wave(4000, 200, 1).Zip(shortWave, (a, b) => a + b).ToArray();
            new BandPassLegacy(1 / Spacing, 50, 1000).ForwardFilter(ref band);
            Assert.InRange(MaxAbs(band, 3000, 4000), 0.9, 1.1);
        }

        [Fact]
        public void CubicSplinePassesThroughItsPointsAndFollowsTheCurve()
        {
            double[] x = Enumerable.Range(0, 21).Select(i => i * 0.5).ToArray();
            double[] y = x.Select(Math.Sin).ToArray();

            var spline = new CubicSpline(x, y, false);
            Assert.Equal(y[7], spline.Interpolate(x[7]), 12);
            Assert.Equal(Math.Sin(3.3), spline.Interpolate(3.3), 3);
            Assert.Equal(0.0, spline.MinX);
            Assert.Equal(10.0, spline.MaxX);

            var single = new CubicSplineFloat(x.Select(v => (float)v).ToArray(), y.Select(v => (float)v).ToArray(), false);
            Assert.Equal(Math.Sin(3.3), single.Interpolate(3.3), 3);

            // clamped ends leave the first and last points flat
            var clamped = new CubicSpline(new double[] { 0, 1, 2, 3 }, new double[] { 0, 1, 4, 9 }, true);
            Assert.Equal(clamped.Interpolate(0), clamped.Interpolate(1e-4), 6);
            Assert.Equal(clamped.Interpolate(3), clamped.Interpolate(3 - 1e-4), 6);
        }

        [Fact]
        public void LinearInterpolatesAndExtendsTheLine()
        {
            Assert.Equal(15.0, Linear.InterpolateBetween(1, 10, 3, 20, 2));
            Assert.Equal(25.0, Linear.InterpolateBetween(1, 10, 3, 20, 4));
        }

        [Fact]
        public void LeastSquaresFitGivesCoefficientsInAscendingPower()
        {
            float[] x = { -2, -1, 0, 1, 2, 3 };
            float[] y = x.Select(v => 1 + 2 * v + 3 * v * v).ToArray();

            var c = PolynomialLeastSquares.FindPolynomialLeastSquaresFit(x, y, 2);

            Assert.Equal(3, c.Count);
            Assert.Equal(1.0, c[0], 6);
            Assert.Equal(2.0, c[1], 6);
            Assert.Equal(3.0, c[2], 6);

            // a line through scattered points: residuals balance out
            var line = PolynomialLeastSquares.FindPolynomialLeastSquaresFit(new float[] { 0, 1, 2 }, new float[] { 0, 2, 1 }, 1);
            Assert.Equal(0.5, line[0], 6);
            Assert.Equal(0.5, line[1], 6);
        }
    }
}
