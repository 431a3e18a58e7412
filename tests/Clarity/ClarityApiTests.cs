extern alias main;

using System;
using System.Globalization;
using System.IO;
using System.IO.Compression;
using System.Linq;
using System.Text;
using ImageMagick;
using ImageMagick.Factories;
using Xunit;
using ZaldaTix.Clarity.Api;
using ZaldaTix.Clarity.Api.Analysis;
using ZaldaTix.Clarity.Api.IO;
using ZaldaTix.Clarity.Api.Magick;

namespace ZaldaTix.Tests
{
    public class ClarityApiTests : IDisposable
    {
        private readonly string _folder = Directory.CreateTempSubdirectory("clarity").FullName;

        public void Dispose() => Directory.Delete(_folder, true);

        /// <summary>The readers as the program's container joins them.</summary>
        private static IFileReaderFactory CreateReaderFactory()
        {
            var magick = new MagickImageFactory();
            return new FileReaderFactory(new ImageReaderFactory(new CompressionFactory(), magick),
                new ImageFileReaderFactory(new MagickImageInfoFactory(), magick));
        }

        private static PavementSurface? Load(string path) =>
            new PavementSurfaceBuilder(CreateReaderFactory(), new ImageDataFactory()).Create(path);

        /// <summary>
        /// A PSI scan, 3 pixels wide and 2 long: uncompressed intensity, Zip range (raw sample 9 is
        /// invalid), one metadata item, then "@@@@". Header fields sit at PsiParser's offsets + 3.
        /// </summary>
        private string WritePsi()
        {
            byte[] intensity = { 10, 20, 30, 40, 50, 60 };
            ushort[] samples = { 100, 200, 9, 400, 500, 600 };
            var raw = new byte[samples.Length * 2];
            Buffer.BlockCopy(samples, 0, raw, 0, raw.Length);
            using var zipped = new MemoryStream();
            using (var zlib = new ZLibStream(zipped, CompressionLevel.Optimal, true)) zlib.Write(raw);
            byte[] range = zipped.ToArray();
            using var metadata = new MemoryStream();
            using (var writer = new BinaryWriter(metadata, Encoding.ASCII, true))
            {
                writer.Write(4); writer.Write(Encoding.ASCII.GetBytes("Lane")); writer.Write((byte)6); writer.Write(5); writer.Write(-1);
                writer.Write(Encoding.ASCII.GetBytes("North"));
            }

            var header = new byte[PsiFileReader.HeaderLength];
            void Put(int offset, byte[] bytes) => bytes.CopyTo(header, offset + 3);
            Put(-3, Encoding.ASCII.GetBytes("psi"));
            Put(0, Encoding.ASCII.GetBytes("1.03"));
            Put(14, Encoding.ASCII.GetBytes("QC"));
            Put(17, Encoding.ASCII.GetBytes("A-40"));
            Put(39, BitConverter.GetBytes(-73.5));
            Put(47, BitConverter.GetBytes(45.25));
            Put(59, Encoding.ASCII.GetBytes("2024-05-06T07:08:09.123+02:00"));
            Put(91, BitConverter.GetBytes(0.002f));
            Put(95, BitConverter.GetBytes(0.001f));
            Put(99, BitConverter.GetBytes(3u));
            Put(103, BitConverter.GetBytes(2u));
            Put(107, new byte[] { 8 });
            Put(108, BitConverter.GetBytes((uint)intensity.Length));
            Put(117, new[] { (byte)Codec3d.Zip });
            Put(118, BitConverter.GetBytes(0.002f));
            Put(122, BitConverter.GetBytes(0.001f));
            Put(126, BitConverter.GetBytes(0.0001f));
            Put(130, BitConverter.GetBytes(3u));
            Put(134, BitConverter.GetBytes(2u));
            Put(138, new byte[] { 16 });
            Put(139, BitConverter.GetBytes((uint)range.Length));
            Put(148, BitConverter.GetBytes(0.1f));
            Put(152, BitConverter.GetBytes((uint)metadata.Length));
            Put(323, BitConverter.GetBytes((ushort)9));

            string path = Path.Combine(_folder, "scan.psi");
            File.WriteAllBytes(path, header.Concat(intensity).Concat(range).Concat(metadata.ToArray()).Concat(Encoding.ASCII.GetBytes("@@@@")).ToArray());
            return path;
        }

        [Fact]
        public void PsiScanIsReadBackWithItsHeaderIntensityAndRange()
        {
            string path = WritePsi();

            PavementSurface surface = Load(path)!;

            Assert.Empty(surface.ValidationMessages);
            Assert.Equal(("scan.psi", "1.03", "QC", "A-40"), (surface.Info.FileName, surface.Info.FileVersion, surface.Info.StateName, surface.Info.RouteName));
            Assert.Equal((45.25, -73.5), (surface.Info.GpsLatitude, surface.Info.GpsLongitude));
            Assert.Equal(new DateTimeOffset(2024, 5, 6, 7, 8, 9, 123, TimeSpan.FromHours(2)), surface.Info.CollectionTimestamp);
            // Rows run across the road: 3 wide at 1 mm, 2 long at 2 mm.
            Assert.Equal(new byte[] { 40, 50, 60 }, surface.IntensityData.GetRowValues(1));
            Assert.Equal(new byte[] { 20, 50 }, surface.IntensityData.GetColumnValues(1));
            Assert.Equal((1f, 2f), (surface.RangeRegisteredData.RowResolution, surface.RangeRegisteredData.ColumnResolution), new ToleranceComparer());
            // Elevation = baseline + vertical resolution * sample, in metres; the invalid sample is NaN.
            float[] first = surface.RangeRegisteredData.GetRowValues(0);
            Assert.Equal(0.11f, first[0], 5);
            Assert.Equal(0.12f, first[1], 5);
            Assert.True(float.IsNaN(first[2]));
            Assert.Equal(new ushort[] { 400, 500, 600 }, surface.RangeUnregisteredData.GetRowValues(1));

            using var reader = CreateReaderFactory().CreateReader(path)!;
            var item = Assert.IsType<MetadataString>(Assert.Single(reader.GetMetadata()));
            Assert.Equal(("Lane", "North"), (item.Name, item.Value));
        }

        [Theory]
        [InlineData("truncated")]
        [InlineData("trailer")]
        [InlineData("signature")]
        public void DamagedPsiScanIsRefusedWithTheValidatorsMessage(string damage)
        {
            string path = WritePsi();
            byte[] bytes = File.ReadAllBytes(path);
            string expected;
            switch (damage)
            {
                case "truncated":
                    long full = bytes.Length;
                    Array.Resize(ref bytes, bytes.Length - 5);
                    expected = string.Format(CultureInfo.CurrentCulture, Resources.InvalidFileSize, bytes.Length, full);
                    break;
                case "trailer":
                    bytes[^1] = (byte)'!';
                    expected = Resources.InvalidTrailer;
                    break;
                default:
                    bytes[0] = (byte)'P';
                    expected = Resources.InvalidSignature;
                    break;
            }
            File.WriteAllBytes(path, bytes);

            PavementSurface surface = Load(path)!;

            Assert.Equal(expected, Assert.Single(surface.ValidationMessages));
            Assert.Equal(0, surface.IntensityData.DataLength);
            Assert.Equal(0, surface.RangeRegisteredData.DataLength);
        }

        [Fact]
        public void CrgFileIsReadThroughTheOpenCrgLibrary()
        {
            string path = Path.Combine(_folder, "road.crg");
            File.WriteAllText(path, string.Join("\n",
                "$CT", "made by the tests", "$",
                "$ROAD_CRG", "REFERENCE_LINE_START_LAT = 47.5 ! degrees", "REFERENCE_LINE_START_LON = 8.25", "$",
                "$KD_Definition", "#:LRFI", "D:reference line u,m", "D:long section at v = -0.5,m", "D:long section at v = 0.0,m", "D:long section at v = 0.5,m", "$",
                "$$$$",
                "       0.0    0.0100    0.0200    0.0300",
                "       0.1    0.0110       NaN    0.0310",
                "       0.2    0.0120    0.0220    0.0320", ""));

            PavementSurface surface = Load(path)!;

            Assert.Equal((47.5, 8.25), (surface.Info.GpsLatitude, surface.Info.GpsLongitude));
            ImageData<float> range = surface.RangeRegisteredData;
            Assert.Equal((3, 3), (range.RowWidth, range.ColumnLength));
            Assert.Equal((500f, 100f), (range.RowResolution, range.ColumnResolution), new ToleranceComparer());
            // Elevations in metres, one row for each u, across v from right to left.
            Assert.Equal(new[] { 0.012f, 0.022f, 0.032f }, range.GetRowValues(2), new ToleranceComparer());
            Assert.True(float.IsNaN(range.GetRowValues(1)[1]));
            Assert.Equal(ushort.MaxValue, surface.RangeUnregisteredData.GetRowValues(1)[1]);
        }

        [Fact]
        public void CrgGridKeepsItsLastRowWhereTheRangeOverTheIncrementFallsJustShort()
        {
            // Seven rows, u from 0.3 to 2.1 m at 0.3 m: (2.1 - 0.3) / 0.3 comes out just below 6.
            string path = Path.Combine(_folder, "rows.crg");
            File.WriteAllText(path, string.Join("\n", new[] { "$KD_Definition", "#:LRFI", "D:reference line u,m", "D:long section at v = -0.5,m", "D:long section at v = 0.5,m", "$", "$$$$" }
                .Concat(Enumerable.Range(1, 7).Select(i => FormattableString.Invariant($"{0.3 * i,10:0.0}{0.01 * i,10:0.00}{0.02 * i,10:0.00}")))) + "\n");

            ImageData<float> range = Load(path)!.RangeRegisteredData;

            Assert.Equal((2, 7), (range.RowWidth, range.ColumnLength));
            Assert.Equal(new[] { 0.07f, 0.14f }, range.GetRowValues(6), new ToleranceComparer());
        }

        [Theory]
        [InlineData(ProfileFileFormat.PPF105)]
        [InlineData(ProfileFileFormat.PPF106)]
        public void ProfileWrittenAsPpfIsReadByTheMainProgramsReader(ProfileFileFormat format)
        {
            var data = new ImageData<float>(new[] { 0.010f, 0.020f, 0.030f, 0.011f, float.NaN, 0.031f }, 3, 2, 5, 100);
            var info = new PavementImageInfo { FileName = "scan.psi", RouteName = "A-40", GpsLatitude = 45.25, GpsLongitude = -73.5 };
            string path = Path.Combine(_folder, "profile.ppf");
            using (IProfileWriter writer = new ProfileWriterFactory().Create(path, format)!)
            {
                Assert.True(writer.WriteLongitudinal(info, data, 2));
                Assert.False(writer.WriteTransverse(info, data, 2));
            }

            // The .NET xunit runner lists a Microsoft.VisualBasic.dll of its own that it does not
            // ship, so the runtime's copy, which the Visual Basic reader needs, is loaded first.
            System.Runtime.Loader.AssemblyLoadContext.Default.LoadFromAssemblyPath(Path.Combine(System.Runtime.InteropServices.RuntimeEnvironment.GetRuntimeDirectory(), "Microsoft.VisualBasic.dll"));
            var file = new main::LORDATIX.Profiles.DataFile();
            Assert.Equal(1, new main::LORDATIX.Profiles.IO.PPFReader().Read(file, path, null));

            Assert.Equal(2, file.NumPoints.GetValue());
            Assert.Equal(0.1f, file.SampleInterval.GetValue(), 5);
            var profile = Assert.Single(file.Profiles.Cast<main::LORDATIX.Profiles.Profile>());
            Assert.Equal(new[] { 30f, 31f }, profile.Elevation.GetValues(), new ToleranceComparer());
            Assert.Equal("Longitudinal at 0.01 m", profile.Name.GetValue());
            Assert.Equal("A-40", file.Roadway.GetValue());
            Assert.Equal(45.25, file.StartLatitude.GetValue(), 4);
        }

        [Fact]
        public void RutDepthsOfATransverseProfile()
        {
            // 3.6 m across at 10 mm: flat, with a 12 mm deep V in the inner wheel path (0.8 to
            // 1.2 m) and a 5 mm one in the outer (2.4 to 2.8 m), on a 1 % cross slope.
            var row = new float[361];
            for (int i = 0; i < row.Length; i++)
            {
                double x = i * 0.01;
                double rut = Math.Max(0, 0.012 * (1 - Math.Abs(x - 1.0) / 0.2)) + Math.Max(0, 0.005 * (1 - Math.Abs(x - 2.6) / 0.2));
                row[i] = (float)(0.01 * x - rut);
            }
            row[300] = float.NaN;
            var analyzer = new RuttingAnalyzer(10f) { InnerEdgeDistance = 0.3048, OuterEdgeDistance = 3.3 };

            RuttingResult result = analyzer.CalculateRutDepth(row);

            Assert.Equal(0.012f, result.InnerRutDepth, 4);
            Assert.Equal(0.005f, result.OuterRutDepth, 4);
            Assert.Equal(0.012f, result.CenterRutDepth, 4);

            // An edge beyond the row leaves the spans that reach it unmeasured.
            analyzer.OuterEdgeDistance = 3.962;
            result = analyzer.CalculateRutDepth(row);
            Assert.Equal(0.012f, result.InnerRutDepth, 4);
            Assert.True(float.IsNaN(result.OuterRutDepth) && float.IsNaN(result.CenterRutDepth));
        }

        [Fact]
        public void RangeIsExportedAsSixteenBitPgmAndIntensityThumbnailIsMade()
        {
            string path = WritePsi();
            var exporter = new ImageExporter(CreateReaderFactory(), new ImageDataFactory(), new MagickQ16ImageFactory(new MagickImageFactory()));
            string pgm = Path.Combine(_folder, "range.pgm");

            exporter.ExportRange(path, pgm).Wait();

            byte[] bytes = File.ReadAllBytes(pgm);
            Assert.Equal("P5\n3 2\n65535\n", Encoding.ASCII.GetString(bytes, 0, 13));
            Assert.Equal(new byte[] { 0, 100, 0, 200, 0, 9 }, bytes.Skip(13).Take(6).ToArray());

            // The thumbnail path: the Q8 image holds the 8-bit intensity as it is.
            using IFileReader reader = CreateReaderFactory().CreateReader(path)!;
            using IClarityImage image = new Q16ClarityImageFactory(new MagickQ16ImageFactory(new MagickImageFactory())).Create(reader.GetIntensity(), reader.ReadInfo().IntensityHeaders)!;
            Assert.Equal((3, 2, 8), (image.Width, image.Height, image.BitDepth));
            Assert.Equal(new byte[] { 10, 20, 30, 40, 50, 60 }, image.GetValues());
            Assert.Equal(MagickQ16ImageFactory.ToQuantum(65535), (byte)255);
        }

        private sealed class ToleranceComparer : System.Collections.Generic.IEqualityComparer<float>, System.Collections.Generic.IEqualityComparer<(float, float)>
        {
            public bool Equals(float x, float y) => Math.Abs(x - y) < 1e-4;
            public int GetHashCode(float obj) => 0;
            public bool Equals((float, float) x, (float, float) y) => Equals(x.Item1, y.Item1) && Equals(x.Item2, y.Item2);
            public int GetHashCode((float, float) obj) => 0;
        }
    }
}
