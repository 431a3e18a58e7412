using System;
using System.Globalization;
using System.IO;
using System.Linq;
using System.Threading;
using FenveDor;
using Packets;
using Packets.DigitalNetworkModules;
using Packets.Identification;
using Packets.Module;
using Packets.NMEA;
using Packets.RealTimeDiagnostics;
using Xunit;

namespace ZaldaTix.Tests
{
    /// <summary>
    /// Tests of 003_Packets: device packets and sentences decoded as the modules send them.
    /// </summary>
    public class PacketsTests
    {
        /// <summary>Runs the action where the decimal point is a group separator.</summary>
        private static void InGermanCulture(Action action)
        {
            CultureInfo old = CultureInfo.CurrentCulture;
            Thread.CurrentThread.CurrentCulture = new CultureInfo("de-DE");
            try { action(); }
            finally { Thread.CurrentThread.CurrentCulture = old; }
        }

        [Fact]
        public void ReadsAGgaSentenceWithWholeSecondsAndAReferenceStation()
        {
            string body = "GPGGA,123519,4807.038,N,01131.000,E,1,08,0.9,545.4,M,46.9,M,2.5,0120";
            InGermanCulture(() =>
            {
                var gga = new GgaSample("$" + body + "*" + GpsUtilities.Crc8(body));

                Assert.True(gga.IsValid);
                Assert.Equal(48.1173, gga.Latitude, 6);
                Assert.Equal(545.4, gga.OrthometricHeight, 6);
                Assert.Equal(2.5, gga.AgeOfDifferentialGPSData, 6);
                Assert.Equal("0120", gga.ReferenceStationID);
            });
        }

        [Fact]
        public void RefusesAnInspvaLogWhoseChecksumDisagrees()
        {
            string body = "INSPVAA,COM1,0,31.0,FINESTEERING,1264,144088.000,02040000,5615,1541;"
                + "1264,144088.002284950,51.116827527,-114.037738908,401.191547167,0.5,0.25,-0.1,1.1,-3.4,7.3,INS_SOLUTION_GOOD";
            InGermanCulture(() =>
            {
                var good = new InspvaSample("#" + body + "*" + GpsUtilities.Crc32(body));
                Assert.True(good.IsValid);
                Assert.Equal(51.116827527, good.Latitude, 9);

                Assert.False(new InspvaSample("#" + body + "*00000000").IsValid);
            });
        }

        private static byte[] WithCrcHighByteFirst(params byte[] head)
        {
            ushort crc = CyclicRedundancyCheck.Calculate(head.Concat(new byte[2]).ToArray(), 0, head.Length);
            return head.Concat(new[] { (byte)(crc >> 8), (byte)crc }).ToArray();
        }

        [Fact]
        public void ReadsModuleRepliesHighByteFirst()
        {
            Assert.True(SendXmlFile.Reply(WithCrcHighByteFirst(0x06, 0x0d, 0x00, 0x01, 0x00, 0x00), out ushort num));
            Assert.Equal(1, num);

            Assert.True(SendXmlFileInfo.Reply(WithCrcHighByteFirst(0x06, 0x0b, 0x00, 0x00, 0x04, 0x00), out uint size));
            Assert.Equal(1024u, size);

            Assert.Equal(0x0102, new FirmwareDataWrite45Plus(new byte[6], new byte[10], 0x0102).Sequence);
        }

        [Fact]
        public void RefusesAHandshakeReplyWhoseCrcDisagrees()
        {
            var ack = new Packets.UdpHandshaking.Packet(new byte[] { 0x06, 1, 0x12, 0x34 });
            Assert.True(ack.IsValid(0x1234));
            Assert.False(ack.IsValid(0x1235));
        }

        [Fact]
        public void RefusesADiagnosticsCommandPacketWhoseCrcDisagrees()
        {
            var p = new byte[17];
            p[0] = 0x17; p[13] = 50; p[14] = 40;
            ushort crc = CyclicRedundancyCheck.Calculate(p, 0, 15);
            p[15] = (byte)crc; p[16] = (byte)(crc >> 8);
            Assert.True(new IsmDiagnosticsCmdPacket(p).IsValid);

            p[14] = 41;
            var corrupted = new IsmDiagnosticsCmdPacket(p);
            Assert.False(corrupted.IsValid);
            Assert.Equal(IsmLaserState.Disconnected, corrupted.LaserState);
        }

        [Fact]
        public void CountsTheDroppedPacketsBetweenSequenceNumbers()
        {
            var sequence = new SequenceData(DnmType.TimeDomainProfile);
            sequence.UpdateDataSequence(new TimeDomainProfilePacket(new byte[13], 10));

            Assert.Equal(0, sequence.DroppedPackets(11));
            Assert.Equal(4, sequence.DroppedPackets(15));
        }

        [Fact]
        public void ReportsPacketsOfTheWrongLengthInvalid()
        {
            var shortBuffer = new byte[5];
            Assert.False(new SpatialDomainPosition(shortBuffer, 0).IsValid);
            Assert.False(new SpatialDomainPacketRTPg(shortBuffer).IsValid);
            Assert.False(new SpatialDomainPacketRTPi(shortBuffer).IsValid);
            Assert.False(new RtpNetModTimeDomain2(shortBuffer).IsValid);
            Assert.False(new TimeDomain1WirePacket1(shortBuffer, new string[0]).IsValid);
        }

        [Fact]
        public void WritesDiagnosticMessagesToXml()
        {
            var list = new MessageList();
            list.Add(new Message("1,3,2,86,10.0.0.7,!low,battery"));

            string xml = new StreamReader(list.Serialize()).ReadToEnd();

            Assert.Contains("<SecondsSinceBoot>86</SecondsSinceBoot>", xml);
            Assert.Contains("<IpAddress>10.0.0.7</IpAddress>", xml);
            Assert.Contains("<LogString>low battery</LogString>", xml);
        }

        [Fact]
        public void KeepsGpsPartsOutOfSyncUntilARecordIsWhole()
        {
            var gps = new Packets.SevenByte.GPS { Data = new byte[16] };
            Assert.True(gps.DataSync);

            Thread.Sleep(20);
            gps.GPS1 = new byte[4];
            Assert.False(gps.DataSync);

            gps.GPS2 = new byte[4];
            gps.GPS3 = new byte[4];
            gps.GPS4 = new byte[4];
            Assert.True(gps.DataSync);
        }

        [Fact]
        public void ConvertsARawLaserPointAsTheElevationArraysDo()
        {
            var ar550 = new byte[RawAR550Packet200mm.LENGTH];
            ar550[3] = 0x20;
            var optocator = new byte[RawOptocatorPacket128mm.LENGTH];
            optocator[2] = 0x08;

            var a = new RawAR550Packet200mm(ar550);
            Assert.Equal(a.LaserPointElevationIn[0], a.ConvertToElevationIn(a.LaserPointData[0]), 3);
            var s = new SimAR550Packet200mm(50);
            Assert.Equal(s.LaserPointElevationIn[0], s.ConvertToElevationIn(s.LaserPointData[0]), 3);
            var o128 = new RawOptocatorPacket128mm(optocator);
            Assert.Equal(o128.LaserPointElevationIn[0], o128.ConvertToElevationIn(o128.LaserPointData[0]), 3);
            var o180 = new RawOptocatorPacket180mm(optocator);
            Assert.Equal(o180.LaserPointElevationIn[0], o180.ConvertToElevationIn(o180.LaserPointData[0]), 3);
        }

        [Fact]
        public void ZeroesDropoutsInTheElevationsWithoutAlarms()
        {
            var ar550 = new byte[RawAR550Packet200mm.LENGTH];
            ar550[3] = 0x10;

            double[] real = new RawAR550Packet200mm(ar550).LaserPointElevationMillimetersNoAlarm;
            Assert.Equal(100 - 4096 * 200.0 / 16383, real[0], 6);
            Assert.All(real.Skip(1), e => Assert.Equal(0.0, e));

            Assert.All(new SimAR550Packet200mm(50, true).LaserPointElevationMillimetersNoAlarm, e => Assert.Equal(0.0, e));
        }
    }
}
