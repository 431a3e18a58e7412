using System;
using System.IO;
using System.Linq;
using System.Text;
using System.Xml.Serialization;
using AmesEngLib;
using FenveDor;
using FenveDor.Orientation;
using FileFormatsStorage;
using FileFormatsStorage.ARD.Header;
using FileFormatsStorage.Checksum;
using FileFormatsStorage.Tar;
using Packets;
using Xunit;

namespace ZaldaTix.Tests
{
    /// <summary>
    /// Tests of 019_AmesEngLib and 002_FileFormatsStorage: made .ard, .adf and .ldf runs read back
    /// through AmesEng.TryRead, as the program's AmesReader reads them.
    /// </summary>
    public class DeviceDataTests : IDisposable
    {
        private readonly string _dir = Path.Combine(Path.GetTempPath(), "DeviceDataTests" + Guid.NewGuid().ToString("N"));

        public DeviceDataTests() { Directory.CreateDirectory(_dir); }

        public void Dispose() { Directory.Delete(_dir, true); }

        private string Write(string name, byte[] data)
        {
            string path = Path.Combine(_dir, name);
            File.WriteAllBytes(path, data);
            return path;
        }

        private static byte[] Xml<T>(T value)
        {
            var ms = new MemoryStream();
            new XmlSerializer(typeof(T)).Serialize(ms, value);
            return ms.ToArray();
        }

        /// <summary>A header block as the .ard readers expect it: its length, then the header.</summary>
        private static byte[] WithLength(byte[] header, byte[] data)
        {
            return BitConverter.GetBytes((ushort)header.Length).Concat(header).Concat(data).ToArray();
        }

        /// <summary>Packs the files into a tar archive with the program's own writer.</summary>
        private string Archive(string name, params string[] files)
        {
            string path = Path.Combine(_dir, name);
            TarArchive arc = TarArchive.CreateOutputTarArchive(new FileStream(path, FileMode.Create));
            foreach (string file in files) { arc.WriteEntry(TarEntry.CreateEntryFromFile(file), true); }
            arc.Close();
            return path;
        }

        private string Events(string name, double feet, string description)
        {
            var events = new Events();
            events.AddMarker(new Marker(feet, EventType.Event, description));
            string path = Path.Combine(_dir, name);
            events.Serialize(path, false);
            return path;
        }

        /// <summary>
        /// A GPS fix (packet 6) at latitude 45°30.5' N, longitude 122°40.25' (or 122°40' and the
        /// given millionths of a minute) at trigger, from the given number of satellites.
        /// </summary>
        private static byte[] GpsPacket(uint trigger, int lonMillionths = 250000, int satellites = 0)
        {
            var p = new byte[50];
            p[27] = (byte)(satellites << 2);
            p[0] = 102;
            p[2] = 4530 & 0xFF; p[3] = 4530 >> 8; p[4] = 500000 & 0xFF; p[5] = (500000 >> 8) & 0xFF; p[6] = 0x10 | (500000 >> 16);
            p[7] = 12240 & 0xFF; p[8] = 12240 >> 8; p[9] = (byte)lonMillionths; p[10] = (byte)(lonMillionths >> 8); p[11] = (byte)(lonMillionths >> 16);
            p[44] = (byte)trigger; p[45] = (byte)(trigger >> 8);
            ushort crc = CyclicRedundancyCheck.Calculate(p, 0, 48);
            p[48] = (byte)crc; p[49] = (byte)(crc >> 8);
            return p;
        }

        /// <summary>
        /// A run of 41 profile records, 4 to the foot, whose elevation is 0.01 in times the record;
        /// the run lies between triggers 8 and 32, with a marker at 5 ft and two GPS fixes.
        /// </summary>
        private string[] ArdEntries()
        {
            string meta = "<MetadataHeader><Parameter><Key>$AssemblyVersion</Key><Value>6.2.0.0</Value></Parameter>"
                + "<SamplesPerFoot>4</SamplesPerFoot><BeginningTrigger>8</BeginningTrigger><EndingTrigger>32</EndingTrigger><District/><Job/><County/><Division/>"
                + "<Lane/><WheelPath/><Pass/><Route/><Comments/></MetadataHeader>";
            var head = new ProfileHeader { Label = "Left", TriggersPerFoot = 4, SamplesPerFoot = 4 };
            byte[] records = Enumerable.Range(0, 41).SelectMany(i => new byte[] { 0 }.Concat(BitConverter.GetBytes(i * 20)).Concat(new byte[8])).ToArray();
            return new[]
            {
                Write("run.meta", Encoding.UTF8.GetBytes(meta)),
                Events("run.evt", 5, "Bridge"),
                Write("run.gps", WithLength(new GpsHeader().Serialize(), GpsPacket(12).Concat(GpsPacket(28)).ToArray())),
                Write("run.pro1", WithLength(Xml(head), records)),
            };
        }

        [Fact]
        public void ReadsAnArdRun()
        {
            string path = Archive("run.ard", ArdEntries());

            Assert.Equal(AmesEng.AMES_READ_RESULT.Successful, AmesEng.TryRead(path, out RaltalinData ad));

            Profile p = Assert.Single(ad.Profiles);
            Assert.Equal("Left", p.Label);
            Assert.Equal(Enumerable.Range(8, 25).Select(i => i * 0.01), p.ElevationInch.Run.Select(x => Math.Round(x, 6)));
            Assert.Equal(6.0, ad.DistanceFeet, 6);
            Assert.Contains(ad.Events.MarkerValues, m => m.Description == "Bridge" && m.LocationFeetFromStart == 5);
            Assert.Equal(new[] { 1.0, 5.0 }, ad.GPS.RawPoints.Select(g => g.DistanceFeet));
            Assert.Equal(45.508333, ad.GPS.RawPoints[0].LatiudeDecimalDegrees, 6);
        }

        [Fact]
        public void PlacesTheGpsReferencedEventOfAnArdRunBetweenItsFixes()
        {
            string[] files = ArdEntries();
            // Six fixes 0.001' of longitude apart at triggers 12 to 32; the event lies a quarter of
            // the way from the one at trigger 20 to the one at trigger 24, so at trigger 21.
            Write("run.gps", WithLength(new GpsHeader().Serialize(), Enumerable.Range(0, 6).SelectMany(k => GpsPacket((uint)(12 + 4 * k), 250000 + 1000 * k)).ToArray()));
            string igr = Write("run.igr", Encoding.UTF8.GetBytes("<InternalGPSReference><Events><Latitude>45.508333333333333</Latitude>"
                + "<Longitude>122.67087083333333</Longitude></Events></InternalGPSReference>"));

            Assert.Equal(AmesEng.AMES_READ_RESULT.Successful, AmesEng.TryRead(Archive("run.ard", files.Concat(new[] { igr }).ToArray()), out RaltalinData ad));

            Assert.Contains(ad.Events.MarkerValues, m => Math.Abs(m.LocationFeetFromStart - 3.25) < 0.001);
        }

        [Fact]
        public void ReadsTheXCalibrationOfAnArdRun()
        {
            XCalibration3D calibration = XCalibration3D.SN2163();
            string calx = Path.Combine(_dir, "run.calx");
            calibration.Serialize(calx);

            Assert.Equal(AmesEng.AMES_READ_RESULT.Successful, AmesEng.TryRead(Archive("run.ard", ArdEntries().Concat(new[] { calx }).ToArray()), out RaltalinData ad));

            Assert.Equal(calibration.Table.Keys, ad.IsmXCalibration.Table.Keys);
            Assert.Equal(calibration.GetXArray(6, 4), ad.IsmXCalibration.GetXArray(6, 4));
        }

        [Fact]
        public void InterpolatesImuSamplesAtAnEarlierTimeAfterALaterOne()
        {
            var imu = new ImuSamples(Enumerable.Range(0, 4).Select(t => new ImuSample(t, (uint)t, 0, 0, 0, t * t, 0, 0)).ToArray());

            Assert.True(imu.TryGetValues(2.5, out double ax, out double ay, out double az));
            Assert.Equal(6.5, ax, 6);
            Assert.True(imu.TryGetValues(0.5, out ax, out ay, out az));
            Assert.Equal(0.5, ax, 6);
        }

        [Fact]
        public void GivesTheDistanceFromOriginOfTheClosestRoutePointInFeet()
        {
            string path = Write("routes.geojson", Encoding.UTF8.GetBytes("{\"features\":[{\"properties\":{\"ROUTE\":\"US1\",\"BDFO\":2,\"EDFO\":3},"
                + "\"geometry\":{\"coordinates\":[[-122.0,45.0],[-122.0,45.01]]}}]}"));

            var dfo = new GeoJson(path, "US1").LatLonToDFO(new GPSPoint { LatitudeDDM = 4500, LongitudeDDM = -12200 }, null, null, null);

            Assert.Equal(2 * 5280.0, dfo, 6);
            // Another file, whose route has a single coordinate, is read on its own.
            string other = Write("other.geojson", Encoding.UTF8.GetBytes("{\"features\":[{\"properties\":{\"ROUTE\":\"US1\",\"BDFO\":7,\"EDFO\":8},"
                + "\"geometry\":{\"coordinates\":[[-122.0,45.0]]}}]}"));
            Assert.Equal(7 * 5280.0, new GeoJson(other, "US1").LatLonToDFO(new GPSPoint { LatitudeDDM = 4500, LongitudeDDM = -12200 }, null, null, null), 6);
        }

        [Fact]
        public void ReadsAnArdRunWhoseHeaderLeavesOutItsJobFields()
        {
            string[] files = ArdEntries();
            Write("run.meta", Encoding.UTF8.GetBytes("<MetadataHeader><Parameter><Key>$AssemblyVersion</Key><Value>6.2.0.0</Value></Parameter>"
                + "<SamplesPerFoot>4</SamplesPerFoot><BeginningTrigger>8</BeginningTrigger><EndingTrigger>32</EndingTrigger></MetadataHeader>"));

            Assert.Equal(AmesEng.AMES_READ_RESULT.Successful, AmesEng.TryRead(Archive("run.ard", files), out RaltalinData ad));

            Assert.Equal(8.0, ad.BeginTrigger);
            Assert.Equal("", ad.Route);
        }

        [Fact]
        public void GivesTheStationsOfAnArdRunInPlusFormat()
        {
            string[] files = ArdEntries();
            Write("run.meta", Encoding.UTF8.GetBytes("<MetadataHeader><Parameter><Key>$AssemblyVersion</Key><Value>6.2.0.0</Value></Parameter>"
                + "<Parameter><Key>BEGINNING_STATION</Key><Value>1205.5</Value></Parameter><Parameter><Key>$STATION_UNIT</Key><Value>USFeet</Value></Parameter>"
                + "<SamplesPerFoot>4</SamplesPerFoot><BeginningTrigger>8</BeginningTrigger><EndingTrigger>32</EndingTrigger></MetadataHeader>"));

            Assert.Equal(AmesEng.AMES_READ_RESULT.Successful, AmesEng.TryRead(Archive("run.ard", files), out RaltalinData ad));

            Assert.Equal("12+06", ad.StartStation);
            Assert.Equal("12+05.5", ad.Stationing.DistanceToStation(0, UnitsLib.LengthUnits.Feet, UnitsLib.StationUnits.English, AnalysisDirection.Forward, 1));
        }

        [Fact]
        public void ReadsTheAttitudeAndVelocityOfAnInspvaSerialLog()
        {
            string[] files = ArdEntries();
            Write("run.gps", WithLength(new GpsHeader().Serialize(), new uint[] { 12, 20, 28 }.SelectMany(t => GpsPacket(t, 250000, 8)).ToArray()));
            string record = "INSPVAA,COM1,0,0,FINE,2000,100.0;2000,100.0,45.5,-122.6,10.0,1.0,2.0,0.5,3.0,4.0,90.0,INS_SOLUTION_GOOD";
            string com = Write("run.com", Encoding.ASCII.GetBytes("[INSPVA]\n#" + record + "*" + GpsUtilities.Crc32(record) + "\n"));

            Assert.Equal(AmesEng.AMES_READ_RESULT.Successful, AmesEng.TryRead(Archive("run.ard", files.Concat(new[] { com }).ToArray()), out RaltalinData ad));

            ImuOrientation attitude = Assert.Single(ad.IMU.Attitudes.Values);
            Assert.Equal(new[] { 4.0, -3.0, 90.0 }, new[] { attitude.Pitch, attitude.Roll, attitude.Yaw });
            Assert.Equal(2.0, Assert.Single(ad.IMU.Velocities.Values).EasthMetersPerSec);
        }

        [Fact]
        public void LeavesOutTheEntryThatATruncatedArdCuts()
        {
            byte[] whole = File.ReadAllBytes(Archive("whole.ard", ArdEntries()));
            string path = Write("cut.ard", whole.Take(whole.Length - 1024 - 300).ToArray());

            Assert.Equal(AmesEng.AMES_READ_RESULT.Successful, AmesEng.TryRead(path, out RaltalinData ad));

            Assert.Empty(ad.Profiles);
            Assert.Contains(ad.Events.MarkerValues, m => m.Description == "Bridge");
        }

        /// <summary>
        /// A package of one profile: 2 samples before the run, 3 in it, 1 after; its .chk holds the
        /// checksums of the entries, the data one changed by dataCrcChange.
        /// </summary>
        private string Adf(uint dataCrcChange)
        {
            var header = new RaltalinData { Version = "5.0" };
            header.Profiles.Add(new Profile(eODS.ODS_1));
            string hdr = Write("run.hdr", Xml(header));
            Func<double, byte[]> sample = v => new Sample(DefaultSamples.Profile_1.Profile, v).FiveByteFormat;
            byte[] collection = { 10, 0, 0, 0, 0 }, postRun = { 15, 0, 0, 0, 0 };
            string dat = Write("run.dat", new[] { sample(9), sample(9), collection, sample(0.5), sample(1), sample(1.5), postRun, sample(7) }
                .SelectMany(x => x).ToArray());
            string evt = Events("run.evt", 0.25, "Joint");
            Func<string, uint> crc = file => { using (var fs = File.OpenRead(file)) return Crc32.GetChecksum(fs); };
            var check = new IntegrityCheck { Header = crc(hdr), Data = crc(dat) + dataCrcChange, Events = crc(evt) };
            return Archive("run.adf", hdr, dat, evt, Write("run.chk", Xml(check)));
        }

        [Fact]
        public void ReadsAnAdfPackage()
        {
            Assert.Equal(AmesEng.AMES_READ_RESULT.Successful, AmesEng.TryRead(Adf(0), out RaltalinData ad));

            Assert.Equal(new[] { 9.0, 9.0 }, ad.Profile_1.ElevationInch.Pre);
            Assert.Equal(new[] { 0.5, 1.0, 1.5 }, ad.Profile_1.ElevationInch.Run);
            Assert.Equal(new[] { 7.0 }, ad.Profile_1.ElevationInch.Post);
            Assert.Contains(ad.Events.MarkerValues, m => m.Description == "Joint" && m.LocationFeetFromStart == 0.25);
        }

        [Fact]
        public void RefusesAnAdfWhoseChecksumDisagrees()
        {
            Assert.Equal(AmesEng.AMES_READ_RESULT.Error, AmesEng.TryRead(Adf(1), out RaltalinData ad));
        }

        /// <summary>
        /// A V5.0 file: the scrambled version tag, a speed of "0" km/h (so no reverse filter) and
        /// otherwise empty fields (so 300 ft of lead-in and lead-out at 4 samples a foot) but the
        /// scrambled beginning reference given, then 2410 samples, 1.25 in steps in the run, with a
        /// marker on sample 1205.
        /// </summary>
        private static byte[] Ldf(params byte[] reference)
        {
            var header = new byte[416];
            header[337] = 0x38;
            header[339] = 0x08;
            reference.CopyTo(header, 405);
            var ms = new MemoryStream();
            var w = new BinaryWriter(ms);
            w.Write(new byte[] { 0x58, 0x36, 0x2D, 0x3E });
            w.Write(header);
            for (int i = 0; i < 2410; i++)
            {
                w.Write((ushort)((i == 1205 ? 0x2000 : 0) | (4096 + (i >= 1200 && i < 1210 ? (i - 1200) * 256 : 0))));
                if (i == 1205) { w.Write((ushort)2); }
            }
            return ms.ToArray();
        }

        [Fact]
        public void ReadsAnLdfRun()
        {
            Assert.Equal(AmesEng.AMES_READ_RESULT.Successful, AmesEng.TryRead(Write("run.ldf", Ldf()), out RaltalinData ad));

            Profile p = Assert.Single(ad.Profiles);
            Assert.Equal(Enumerable.Range(0, 10).Select(i => i * 1.25), p.ElevationInch.Run);
            Assert.Contains(ad.Events.MarkerValues, m => m.TypeCode == 2 && m.LocationFeetFromStart == 1.25);
        }

        [Fact]
        public void ReadsBothTracksOfAnLdfRunWhoseNameRepeatsTheTrackDigit()
        {
            Write("2101.ldf", Ldf());

            Assert.Equal(AmesEng.AMES_READ_RESULT.Successful, AmesEng.TryRead(Write("1101.ldf", Ldf()), out RaltalinData ad));

            Assert.Equal(2, ad.Profiles.Count);
            Assert.Equal(ad.Profiles[0].ElevationInch.Run, ad.Profiles[1].ElevationInch.Run);
        }

        [Fact]
        public void ReadsTheNegativeBeginningReferenceOfAnLdfRun()
        {
            // "-125" in the 10-character reference field, scrambled as the file format has it.
            byte[] reference = { 0x28, 0x38, 0x38, 0x38, 0x08, 0x08, 0x0D, 0x0A, 0x09, 0x05 };

            Assert.Equal(AmesEng.AMES_READ_RESULT.Successful, AmesEng.TryRead(Write("run.ldf", Ldf(reference)), out RaltalinData ad));

            Assert.Equal(-125, ad.BeginningReference);
        }

        [Fact]
        public void ReadsRunsThatAnotherReaderHasOpen()
        {
            string ldf = Write("run.ldf", Ldf()), adf = Adf(0);
            using (File.OpenRead(ldf))
            using (File.OpenRead(adf))
            {
                Assert.Equal(AmesEng.AMES_READ_RESULT.Successful, AmesEng.TryRead(ldf, out RaltalinData ad));
                Assert.Single(ad.Profiles);
                Assert.Equal(AmesEng.AMES_READ_RESULT.Successful, AmesEng.TryRead(adf, out ad));
                Assert.Equal(new[] { 0.5, 1.0, 1.5 }, ad.Profile_1.ElevationInch.Run);
            }
        }

        [Fact]
        public void RefusesAMissingFileAndAnUnknownExtension()
        {
            Assert.Equal(AmesEng.AMES_READ_RESULT.IllegalPath, AmesEng.TryRead(Path.Combine(_dir, "none.ard"), out RaltalinData ad));
            Assert.Equal(AmesEng.AMES_READ_RESULT.InvalidExtension, AmesEng.TryRead(Write("run.txt", new byte[1]), out ad));
        }
    }
}
