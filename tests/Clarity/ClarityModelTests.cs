using System;
using System.Collections.Concurrent;
using System.Collections.Generic;
using System.Drawing;
using System.Globalization;
using System.IO;
using System.Linq;
using System.Text.Json;
using System.Threading;
using LORDATIX.Units;
using LORDATIX.Units.Categories;
using Xunit;
using ZaldaTix.Clarity.Model;
using ZaldaTix.Clarity.Model.Options;

namespace ZaldaTix.Tests
{
    public class ClarityModelTests
    {
        private static NumberFormatter CreateFormatter()
        {
            CultureInfo.CurrentCulture = CultureInfo.InvariantCulture;
            return new NumberFormatter(new UnitConversion(new UnitCategoryFactory()));
        }

        [Fact]
        public void LengthAndSpeedAreConvertedAndFormattedInBothUnitSets()
        {
            var formatter = CreateFormatter();
            var factory = new DataFormatFactory();
            DataFormatSpec metric = factory.CreateSpec(true), uscs = factory.CreateSpec(false);

            Assert.Equal("10.00", formatter.FormatNumber(3.048, UnitId.Meters, uscs.LongDistance));
            Assert.Equal("1.000", formatter.FormatNumber(0.0254f, UnitId.Meters, uscs.ShortDistance));
            Assert.Equal("60.0", formatter.FormatNumber(26.8224f, UnitId.MetersPerSec, uscs.Speed));
            Assert.Equal("36.0", formatter.FormatNumber(10.0, UnitId.MetersPerSec, metric.Speed));
            Assert.Equal("ft", formatter.FormatUnit(uscs.LongDistance.Unit));
            Assert.Equal(3.048, formatter.ParseDouble("10", UnitId.Feet, UnitId.Meters), 9);
            Assert.Equal(25.4f, formatter.ParseSingle("1", UnitId.Inches, UnitId.Millimeters), 4);

            // The profile charts convert their arrays in place.
            float[] positions = { 0.3048f, 1.524f };
            Assert.True(formatter.UnitConverter.Convert(positions, UnitId.Meters, UnitId.Feet));
            Assert.Equal(1f, positions[0], 4);
            Assert.Equal(5f, positions[1], 4);
        }

        [Fact]
        public void ConversionsThatTheTableDoesNotHoldAreRefused()
        {
            var formatter = CreateFormatter();
            var converter = formatter.UnitConverter;
            var unknown = (UnitId)999;

            Assert.False(converter.Convert(1.0, out double value, unknown, UnitId.Meters));
            Assert.Equal(0, value);
            Assert.Equal("", formatter.FormatNumber(1.0, UnitId.Meters, new DataFormat { Unit = unknown }));
            Assert.Throws<KeyNotFoundException>(() => formatter.FormatUnit(unknown));
            Assert.Equal(UnitId.None, converter.UnitIdFromUnitCode("furlong"));
            // Units of two categories, and a pair that its category holds no factor for.
            Assert.Equal("", formatter.FormatNumber(1.0, UnitId.Meters, new DataFormat { Unit = UnitId.KPH }));
            Assert.False(converter.Convert(1f, out float _, UnitId.FeetPerMin, UnitId.FeetPerSec));
            // Equal units convert unchanged, also where the category lists no such pair (Mass).
            Assert.True(converter.Convert(2.5, out value, UnitId.Kilogram, UnitId.Kilogram));
            Assert.Equal(2.5, value);
        }

        [Fact]
        public void ScalesStoreTheSavedPositionInTheirOwnUnit()
        {
            // The settings hold the transverse position as 1.5 m; the intensity and the range
            // viewer each make a millimetre scale on the same settings.
            var options = new ScaleOptions { Position = 1.5f, PositionUnit = UnitId.Meters };
            var factory = new ScaleFactory(new UnitConversion(new UnitCategoryFactory()));

            Scale intensity = factory.Create(2f, UnitId.Millimeters, options);
            Scale range = factory.Create(1f, UnitId.Millimeters, options);

            Assert.Equal(750f, intensity.Length);
            Assert.Equal(1500f, range.ScaledLength);
            Assert.Equal(1.5f, range.GetScaledLength(UnitId.Meters), 4);

            // A position saved as 10 ft over 0.25 m samples lies at sample 12.192.
            var feet = new ScaleOptions { Position = 10f, PositionUnit = UnitId.Feet };
            var calculator = new DistanceCalculator(new UnitConversion(new UnitCategoryFactory()), 0.25f, UnitId.Meters, feet);
            Assert.Equal(12.192f, calculator.DistanceIndex, 3);
        }

        [Fact]
        public void FolderListFollowsFilesRenamedIntoAndOutOfASupportedType()
        {
            string folder = Directory.CreateTempSubdirectory("clarity").FullName;
            try
            {
                File.WriteAllText(Path.Combine(folder, "scan.part"), "");
                File.WriteAllText(Path.Combine(folder, "photo.png"), "");
                using var source = new DirectorySource(folder);
                source.Refresh();

                File.Move(Path.Combine(folder, "scan.part"), Path.Combine(folder, "scan.psi"));
                File.Move(Path.Combine(folder, "photo.png"), Path.Combine(folder, "photo.txt"));

                // The watcher reports on its own thread.
                string[] expected = { Path.Combine(folder, "scan.psi") };
                for (int i = 0; i < 100 && !source.FilePaths.SequenceEqual(expected); i++)
                {
                    System.Threading.Thread.Sleep(50);
                }
                Assert.Equal(expected, source.FilePaths);
            }
            finally
            {
                Directory.Delete(folder, true);
            }
        }

        private sealed class PostQueue : SynchronizationContext
        {
            public readonly BlockingCollection<Action> Posts = new();
            public override void Post(SendOrPostCallback callback, object state) => Posts.Add(() => callback(state));
        }

        [Fact]
        public void FolderChangesReachTheListOnTheThreadThatOpenedIt()
        {
            string folder = Directory.CreateTempSubdirectory("clarity").FullName;
            var previous = SynchronizationContext.Current;
            var queue = new PostQueue();
            SynchronizationContext.SetSynchronizationContext(queue);
            try
            {
                using var source = new DirectorySource(folder);
                // Made while the folder is opened, so both the watcher and Refresh see it.
                File.WriteAllText(Path.Combine(folder, "scan.psi"), "");
                Assert.True(queue.Posts.TryTake(out Action created, 5000));
                source.Refresh();
                created();
                Assert.Equal(new[] { Path.Combine(folder, "scan.psi") }, source.FilePaths);
            }
            finally
            {
                SynchronizationContext.SetSynchronizationContext(previous);
                Directory.Delete(folder, true);
            }
        }

        [Fact]
        public void ModelOptionsAreWrittenAsJsonAndReadBack()
        {
            string folder = Path.Combine(Path.GetTempPath(), "clarity-" + Guid.NewGuid().ToString("N"));
            Directory.CreateDirectory(folder);
            try
            {
                var factory = new ModelOptionsFactory(new DataFormatFactory());
                ModelOptions options = factory.Create();
                options.HighlightInvalidPixels = false;
                options.InvalidPixelColor = Color.Blue;
                options.AddRecentPath(Path.Combine(folder, "gone"));
                options.AddRecentPath(folder);
                options.Rutting.InsideEdgePosition = 500;
                options.TransverseProfile.Position = 1.5f;
                options.TransverseProfile.PositionUnit = UnitId.Meters;
                options.SelectedDataFormatKey = options.DataFormats.Keys.First(key => key != options.SelectedDataFormatKey);
                string path = Path.Combine(folder, "ModelSettings.json");
                using (var stream = new FileStream(path, FileMode.Create))
                {
                    JsonSerializer.Serialize(stream, options, new JsonSerializerOptions { WriteIndented = true });
                }

                ModelOptions read = factory.Create(path);

                Assert.False(read.HighlightInvalidPixels);
                Assert.Equal(Color.Blue, read.InvalidPixelColor);
                Assert.Equal(new[] { folder }, read.RecentPaths.Select(recent => recent.Path));
                Assert.Equal(500, read.Rutting.InsideEdgePosition);
                Assert.Equal(1.5f, read.TransverseProfile.Position);
                Assert.Equal(UnitId.Meters, read.TransverseProfile.PositionUnit);
                Assert.Equal(UnitId.Millimeters, read.LongitudinalProfile.PositionUnit);
                Assert.Equal(2, read.DataFormats.Count);
                Assert.Equal(options.SelectedDataFormat.Name, read.SelectedDataFormat.Name);

                // A settings file that another program holds open gives the defaults.
                using (new FileStream(path, FileMode.Open, FileAccess.Read, FileShare.None))
                {
                    Assert.True(factory.Create(path).HighlightInvalidPixels);
                }
            }
            finally
            {
                Directory.Delete(folder, true);
            }
        }
    }
}
