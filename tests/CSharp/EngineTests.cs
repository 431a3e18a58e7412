using System;
using System.Globalization;
using System.IO;
using System.Linq;
using LORDATIX.Profiles;
using LORDATIX.Profiles.IO;
using LORDATIX.Units;
using Xunit;
using ZaldaTix.Common;

namespace ZaldaTix.Tests
{
    /// <summary>
    /// Tests of the 029 analyses that compute through the native engine (stubs/TGF_PV), run as the
    /// program runs them, on profiles the tests make and read through the text importer.
    /// </summary>
    public class EngineTests
    {
        private static readonly UnitInformation MetricUnits = new UnitInformation(false, true, eUnit.Meters, eUnit.Millimeters);

        /// <summary>Reads a left and right profile (mm, <paramref name="interval"/> m apart) into a new file of <paramref name="files"/>.</summary>
        internal static DataFile MakeFile(DataFileCollection files, float interval, Func<int, double> left, Func<int, double> right, int count)
        {
            string path = Path.Combine(Path.GetTempPath(), "EngineTests" + Guid.NewGuid().ToString("N") + ".txt");
            File.WriteAllLines(path, new[] { "Left,Right" }.Concat(Enumerable.Range(0, count).Select(i =>
                string.Format(CultureInfo.InvariantCulture, "{0:R},{1:R}", left(i), right(i)))));
            var parameters = new GenericTextReaderParams { SampleInterval = interval, SampleIntervalUnit = eUnit.Meters, ElevationUnit = eUnit.Millimeters, DataStartLine = 1 };
            parameters.ColumnLocations.Add(eImportColumnType.Left);
            parameters.ColumnLocations.Add(eImportColumnType.Right);
            var file = new DataFile();
            Assert.Equal(1, GenericTextReader.Read(file, path, parameters, new DataFileProcessor()));
            File.Delete(path);
            files.Add(file);
            return file;
        }

        /// <summary>A gently rolling profile (mm) with a 12 mm bump, <paramref name="width"/> m long, centred at <paramref name="bumpAt"/> m.</summary>
        private static double Rolling(int i, double interval, double bumpAt, double width = 0.6)
        {
            double x = i * interval, d = Math.Abs(x - bumpAt);
            return 2 * Math.Sin(x / 7.0) + (d < width / 2 ? 12 * Math.Cos(Math.PI * d / width) : 0);
        }

        [Fact]
        public void StraightedgeFindsTheDeviationAtTheBump()
        {
            var files = new DataFileCollection();
            MakeFile(files, 0.05f, i => Rolling(i, 0.05, 40), i => Rolling(i, 0.05, 40), 1600);
            var analysis = new Common.Analyses.RSE.Analysis(true, files);
            analysis.StraightedgeLength.SetValue(3f, eUnit.Meters);
            analysis.DeviationThreshold.SetValue(7f, eUnit.Millimeters);
            analysis.AddSelection(eChannelType.Left, files);
            Assert.True(new Common.Analyses.RSE.Analyzer().Analyze(analysis, files));

            var result = analysis.Results.Values.Single();
            var segment = result.DeviationSegments.Single();
            Assert.InRange(segment.StartIndex.GetValue() * 0.05, 39.5, 40.0);
            Assert.InRange(segment.StopIndex.GetValue() * 0.05, 40.0, 40.5);
            Assert.InRange(result.DeviationCropped.GetValues(eUnit.Millimeters).Max(), 11f, 12.5f);

            analysis.StraightedgeLength.SetValue(100f, eUnit.Meters);
            Assert.False(new Common.Analyses.RSE.Analyzer().Analyze(analysis, files));
        }

        [Fact]
        public void ProfilographCountsTheBumpAsADefectOfItsLot()
        {
            var files = new DataFileCollection();
            MakeFile(files, 0.05f, i => Rolling(i, 0.05, 75, 1.2), i => Rolling(i, 0.05, 75, 1.2), 2901);
            var analysis = new Common.Analyses.PG.Analysis(true, files);
            analysis.SegmentLength.SetValue(50f, eUnit.Meters);
            analysis.AddSelection(eChannelType.Left, files);
            analysis.SelectedProfiles[0].IsReference.SetValue(true);
            Assert.True(new Common.Analyses.PG.Analyzer().Analyze(analysis, files.AsReadOnlyDictionary(), false));

            var result = analysis.Results.Values.Single();
            Assert.InRange(result.TraceCropped.GetValues(eUnit.Millimeters).Max(), 11f, 12.5f);
            var defect = result.DefectStats.Single(d => d.Height.GetValue(eUnit.Millimeters) > 5);
            Assert.InRange(defect.StartX.GetValue(eUnit.Meters), 74.3f, 74.7f);
            Assert.InRange(defect.Height.GetValue(eUnit.Millimeters), 8f, 10f);
            Assert.Equal(3, result.LotStats.Count);
            Assert.InRange(result.LotStats[1].RawPI.GetValue(eUnit.MillimetersPerKilometer), 160f, 220f);
            Assert.True(result.LotStats[0].RawPI.GetValue(eUnit.MillimetersPerKilometer) < 20f);

            files.Clear();
            MakeFile(files, 0.05f, i => 0, i => 0, 100);
            analysis.SegmentLength.SetValue(1f, eUnit.Meters);
            analysis.SelectedProfiles.Clear();
            analysis.AddSelection(eChannelType.Left, files);
            analysis.SelectedProfiles[0].IsReference.SetValue(true);
            Assert.False(new Common.Analyses.PG.Analyzer().Analyze(analysis, files.AsReadOnlyDictionary(), false));
        }

        [Fact]
        public void CurlAndWarpGivesANegativeGradientForSlabsCurledUp()
        {
            // 20 slabs 4.5 m long, each curled up to a radius of 1000 m (edges 2.5 mm above the centre).
            Func<int, double> curled = i => { double u = (i * 0.025) % 4.5 - 2.25; return 1000 * 0.5 * u * u / 1000; };
            var files = new DataFileCollection();
            var file = MakeFile(files, 0.025f, curled, curled, 3601);
            var analysis = new Common.Analyses.CW.Analysis(MetricUnits, files);
            // A metric project shows the K-value in KPa/m; the analyzer reads it back in psi/in.
            analysis.SetUnitSystem(MetricUnits);
            Assert.Equal(300f, analysis.KValue.GetValue(eUnit.SpcWtPsiPerInch), 1);
            var selection = new SelectedProfile(file.Key.GetValue(), "");
            selection.SectionKey.SetValue(file.DefaultSectionKey.GetValue());
            analysis.SelectedProfiles.Add(selection);
            new Common.Analyses.CW.Analyzer().Analyze(analysis, files);
            Assert.Equal(2, analysis.ProfileResults.Count);
            Assert.True(float.IsNaN(analysis.ProfileResults[0].PseudoGradient.Mean));

            foreach (Profile profile in file.Profiles)
                for (int j = 0; j <= 20; j++)
                {
                    var joint = new Joint();
                    joint.JointNote.SetValue(eJointNote.Joint);
                    joint.LocationIndex.SetValue(j * 180);
                    profile.Joints.Add(joint);
                }
            new Common.Analyses.CW.Analyzer().Analyze(analysis, files);
            var result = analysis.ProfileResults[0];
            Assert.Equal(20, result.PseudoGradient.PseudoGradient.Length);
            UnitConversion.ConvertScalar(result.PseudoGradient.Mean, out float mean, result.PseudoGradient.Unit, eUnit.MicrostrainsPerMeter);
            Assert.InRange(mean, -5 * 855f, -855f);
            Assert.InRange(result.RideQuality.Value, 0.1f, 5f);
        }

        /// <summary>A random-walk profile (mm): its slope spectrum is flat, as a road's roughly is.</summary>
        private static double[] RandomWalk(int count, int seed)
        {
            var random = new Random(seed);
            var z = new double[count];
            for (int i = 1; i < count; i++) z[i] = z[i - 1] + random.NextDouble() - 0.5;
            return z;
        }

        /// <summary>Centred moving average of <paramref name="z"/> over <paramref name="points"/> points.</summary>
        private static double[] MovingAverage(double[] z, int points)
        {
            return z.Select((_, i) => z.Skip(Math.Max(0, i - points / 2)).Take(Math.Min(z.Length, i + points / 2 + 1) - Math.Max(0, i - points / 2)).Average()).ToArray();
        }

        [Fact]
        public void ScreenerFlagsFilteredAndWavyProfiles()
        {
            double[] raw = RandomWalk(8000, 1), other = RandomWalk(8000, 2);
            double[] smoothed = MovingAverage(raw, 41), longWaves = MovingAverage(other, 201);
            var files = new DataFileCollection();
            // Left as measured, right smoothed over 2 m; left with waves over 10 m removed, right with 25 m waves added.
            var first = MakeFile(files, 0.05f, i => raw[i], i => smoothed[i], 8000);
            var second = MakeFile(files, 0.05f, i => other[i] - longWaves[i], i => other[i] + 30 * Math.Sin(2 * Math.PI * i * 0.05 / 25), 8000);
            var analysis = new Common.Analyses.Screener.Analysis(MetricUnits, files);
            foreach (var file in files)
            {
                var selection = new SelectedProfile(file.Key.GetValue(), "");
                selection.SectionKey.SetValue(file.DefaultSectionKey.GetValue());
                analysis.SelectedProfiles.Add(selection);
            }
            new Common.Analyses.Screener.Analyzer().Analyze(analysis, files);
            Common.Analyses.Screener.ProfileResult Result(DataFile file, eChannelType type) =>
                analysis.ProfileResults.Single(r => r.ProfileKey == file.Profiles.ItemByType(type).Key);

            var measured = Result(first, eChannelType.Left);
            Assert.Equal(Common.Analyses.Screener.LowPassFilterSeverity.NotFiltered, measured.LowPassFilterResult.Severity);
            Assert.Equal(Common.Analyses.Screener.HighPassFilterSeverity.NotFiltered, measured.HighPassFilterResult.Severity);
            Assert.Equal(Common.Analyses.Screener.SkewedPsdType.Normal, measured.SkewedPsdResult.Severity);
            Assert.Equal(Common.Analyses.Screener.LowPassFilterSeverity.SeverelyFiltered, Result(first, eChannelType.Right).LowPassFilterResult.Severity);
            Assert.Equal(Common.Analyses.Screener.HighPassFilterSeverity.Filtered, Result(second, eChannelType.Left).HighPassFilterResult.Severity);
            Assert.Equal(Common.Analyses.Screener.SkewedPsdType.Wavy, Result(second, eChannelType.Right).SkewedPsdResult.Severity);

            // Under 100 ft the spectral checks cannot run.
            files.Clear();
            analysis.SelectedProfiles.Clear();
            var shortFile = MakeFile(files, 0.05f, i => raw[i], i => raw[i], 400);
            var shortSelection = new SelectedProfile(shortFile.Key.GetValue(), "");
            shortSelection.SectionKey.SetValue(shortFile.DefaultSectionKey.GetValue());
            analysis.SelectedProfiles.Add(shortSelection);
            new Common.Analyses.Screener.Analyzer().Analyze(analysis, files);
            Assert.False(analysis.ProfileResults[0].LowPassFilterResult.Success);
            Assert.False(analysis.ProfileResults[0].HighPassFilterResult.Success);
            Assert.False(analysis.ProfileResults[0].SkewedPsdResult.Success);
        }
    }
}
