using System;
using System.Globalization;
using System.IO;
using System.Linq;
using System.Text;
using System.Xml.Serialization;
using AmesEngLib;
using FenveDor;
using FileFormatsStorage.ARD.Header;
using FileFormatsStorage.Tar;
using Xunit;

namespace ZaldaTix.Tests
{
    /// <summary>
    /// Tests of the .ard part readers of 002_FileFormatsStorage: made runs read back through
    /// AmesEng.TryRead, as the program's AmesReader reads them.
    /// </summary>
    public class ArdFilesTests : IDisposable
    {
        private readonly string _dir = Path.Combine(Path.GetTempPath(), "ArdFilesTests" + Guid.NewGuid().ToString("N"));

        public ArdFilesTests() { Directory.CreateDirectory(_dir); }

        public void Dispose() { Directory.Delete(_dir, true); }

        /// <summary>
        /// Packs the entries, each a name and its bytes, into an .ard with the program's own tar
        /// writer and reads it back.
        /// </summary>
        private RaltalinData Read(params Tuple<string, byte[]>[] entries)
        {
            string path = Path.Combine(_dir, "run.ard");
            TarArchive arc = TarArchive.CreateOutputTarArchive(new FileStream(path, FileMode.Create));
            foreach (var e in entries)
            {
                string file = Path.Combine(_dir, e.Item1);
                File.WriteAllBytes(file, e.Item2);
                arc.WriteEntry(TarEntry.CreateEntryFromFile(file), true);
            }
            arc.Close();
            Assert.Equal(AmesEng.AMES_READ_RESULT.Successful, AmesEng.TryRead(path, out RaltalinData ad));
            return ad;
        }

        private static Tuple<string, byte[]> Meta(int samplesPerFoot, int begin, int end, string parameters = "")
        {
            string meta = "<MetadataHeader><Parameter><Key>$AssemblyVersion</Key><Value>6.2.0.0</Value></Parameter>" + parameters
                + $"<SamplesPerFoot>{samplesPerFoot}</SamplesPerFoot><BeginningTrigger>{begin}</BeginningTrigger><EndingTrigger>{end}</EndingTrigger>"
                + "<District/><Job/><County/><Division/><Lane/><WheelPath/><Pass/><Route/><Comments/></MetadataHeader>";
            return Tuple.Create("run.meta", Encoding.UTF8.GetBytes(meta));
        }

        /// <summary>An entry as the .ard readers expect it: its header's length, the header, then the data.</summary>
        private static Tuple<string, byte[]> Entry<T>(string name, T header, byte[] data)
        {
            var ms = new MemoryStream();
            new XmlSerializer(typeof(T)).Serialize(ms, header);
            byte[] h = ms.ToArray();
            return Tuple.Create(name, BitConverter.GetBytes((ushort)h.Length).Concat(h).Concat(data).ToArray());
        }

        /// <summary>A beginning station of 1234.5 ft, read where the decimal separator is a comma.</summary>
        [Fact]
        public void ReadsTheBeginningStationInEnUsWhateverTheCulture()
        {
            CultureInfo culture = CultureInfo.CurrentCulture;
            CultureInfo.CurrentCulture = new CultureInfo("de-DE");
            try
            {
                RaltalinData ad = Read(Meta(4, 8, 32, "<Parameter><Key>BEGINNING_STATION</Key><Value>1234.5</Value></Parameter><Parameter><Key>$STATION_UNIT</Key><Value>Feet</Value></Parameter>"));
                Assert.Equal(1234.5, ad.BeginningReference);
            }
            finally { CultureInfo.CurrentCulture = culture; }
        }

        /// <summary>A metadata header cut off after 100 bytes.</summary>
        [Fact]
        public void RefusesATruncatedMetadataHeader()
        {
            Assert.Throws<InvalidOperationException>(() => MetadataHeader.Deserialize(Meta(4, 8, 32).Item2.Take(100).ToArray()));
        }

        /// <summary>
        /// 41 profile records, 4 to the foot, whose elevation is 0.01 in times the record; the
        /// first is a gap (bytes 5 to 8 all 0xFF), which has no earlier record to repeat.
        /// </summary>
        [Fact]
        public void ReadsAProfileWhoseFirstRecordIsAGap()
        {
            byte[] records = Enumerable.Range(0, 41).SelectMany(i => new byte[] { 0 }.Concat(BitConverter.GetBytes(i * 20)).Concat(new byte[8])).ToArray();
            for (int i = 5; i <= 8; i++) { records[i] = 255; }
            var head = new ProfileHeader { Label = "Left", TriggersPerFoot = 4, SamplesPerFoot = 4 };

            RaltalinData ad = Read(Meta(4, 8, 32), Entry("run.pro1", head, records));

            Profile p = Assert.Single(ad.Profiles);
            Assert.Equal(Enumerable.Range(8, 25).Select(i => i * 0.01), p.ElevationInch.Run.Select(x => Math.Round(x, 6)));
        }

        /// <summary>
        /// A system stream of left profile samples, a speed after every second one, one foot to
        /// the sample with the run between samples 2 and 4, and a GPS-DMI sample of 36 km/h at
        /// trigger 100 with a GPS delay of one second.
        /// </summary>
        [Fact]
        public void FilesSystemSpeedsByRunSectionAndShiftsDmiStationsByKph()
        {
            Func<SampleDescript, double, byte[]> sample = (d, v) => new Sample(d, v).FiveByteFormat;
            byte[] profile = sample(DefaultSamples.Profile_1.Profile, 0.5);
            byte[] syst = Enumerable.Range(0, 4).SelectMany(i => profile.Concat(profile).Concat(sample(DefaultSamples.System.Speed, 30 + i)))
                .Concat(sample(DefaultSamples.GetByteIdentifier(194), 36))
                .Concat(new Sample(DefaultSamples.GetByteIdentifier(207), 100u).FiveByteFormat).ToArray();
            var head = new ProfileHeader { Label = "Left", XOffset = -10, TriggersPerFoot = 1, SamplesPerFoot = 1 };

            RaltalinData ad = Read(Meta(1, 2, 4, "<Parameter><Key>GPS_DELAY_MSEC</Key><Value>1000</Value></Parameter>"),
                Entry("run.pro1", head, new byte[0]), Tuple.Create("run.syst", syst));

            Assert.Equal(new[] { 2.0, 4.0, 6.0 }, ad.Speeds.PostRunValues.Select(s => s.Location));
            Assert.Equal(new[] { 0.0, 2.0 }, ad.Speeds.CollectionValues.Select(s => s.Location));
            // 36 km/h is 32.808 ft/s.
            Assert.Equal(98 - 32.808, Assert.Single(ad.GpsDmiSamples).StationFt, 3);
        }

        /// <summary>An IMU at 100 Hz whose 16-bit sample counter wraps from 65535 to 0.</summary>
        [Fact]
        public void CountsAWrapOfTheImuCounterAsOneSample()
        {
            byte[] records = new ushort[] { 65534, 65535, 0, 1 }.SelectMany(c =>
            {
                var r = new byte[24];
                r[20] = (byte)(c >> 8); r[21] = (byte)c;
                return r;
            }).ToArray();

            RaltalinData ad = Read(Meta(4, 0, 10), Entry("run.imu", new ImuHeader { SampleRateHz = 100 }, records));

            double[] seconds = ad.IMU.Samples.Values.Select(s => s.Seconds).ToArray();
            Assert.Equal(new[] { 0.01, 0.01, 0.01 }, seconds.Skip(1).Zip(seconds, (b, a) => Math.Round(b - a, 6)));
        }

        /// <summary>
        /// A texture of six words, three of them encoder pulses, with no start or end marker, so
        /// the run's beginning trigger 8 lies past its last pulse.
        /// </summary>
        [Fact]
        public void ReadsATextureThatEndsBeforeTheBeginningTrigger()
        {
            byte[] words = Enumerable.Repeat(new byte[] { 0x40, 0, 0, 1 }, 3).SelectMany(w => w).ToArray();

            RaltalinData ad = Read(Meta(4, 8, 32), Entry("run.txt1", new TextureHeader { TriggersPerFoot = 4 }, words));

            ITextureData t = Assert.Single(ad.Textures);
            Assert.Equal(3, t.EncoderCount);
            Assert.Equal(5, t.RawStart);
        }
    }
}
