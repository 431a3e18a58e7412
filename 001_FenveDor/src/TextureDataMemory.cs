using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using Analysis.Interpolation;
using UnitsLib;

namespace FenveDor
{
    /// <summary>
    /// The texture laser readings of one sensor, held in memory as the raw 16-bit words of the
    /// device: the low 14 bits are the reading, bit 0x4000 marks an encoder pulse and bit 0x8000
    /// an alarm (no valid reading).
    /// </summary>
    public class TextureDataMemory : ITextureData
    {
        private const ushort ENCODER_BIT = 0x4000;
        private const ushort ALARM_BIT = 0x8000;
        private const ushort VALUE_MASK = 0x3FFF;

        private readonly double _laserScaleOneInch;
        private readonly double _laserZero;
        private readonly TextureBridging _bridging;

        /// <summary>
        /// A sensor of an .ard run; samplesPerFoot is the number of encoder pulses per foot.
        /// </summary>
        public TextureDataMemory(eODS ods, DeviceType laserType, double horizontalCalFactor, double samplesPerFoot,
            double xOffset, double yOffset, double laserScaleOneInch, double laserZero)
        {
            ODS = ods;
            LaserType = laserType;
            HorizontalCalFactor = horizontalCalFactor;
            SampleRate = samplesPerFoot;
            XOffset = xOffset;
            YOffset = yOffset;
            _laserScaleOneInch = laserScaleOneInch;
            _laserZero = laserZero;
        }

        /// <summary>
        /// A .txr entry of an .adf package: little-endian raw words at the run's trigger spacing,
        /// scaled as the .ldf body that PullTexture makes of it (204.8 counts an inch, 4096 at
        /// zero); alarm readings are filled as bridging says.
        /// </summary>
        public TextureDataMemory(ref RaltalinData ad, MemoryStream ms, TextureBridging bridging, bool englishUnits)
            : this(eODS.ODS_1, DeviceType.Undefined, ad.HorizontalCalFactor, 1.0 / ad.FeetPerTrigger, 0, 0, 204.8, 4096)
        {
            _bridging = bridging;
            Units = englishUnits ? UnitSystem.English : UnitSystem.Metric;
            var data = new List<ushort>();
            var br = new BinaryReader(ms);
            while (ms.Length - ms.Position >= 2) { data.Add(br.ReadUInt16()); }
            UnScaledRawData = data.ToArray();
            EncoderCount = EndEncoder = data.Count(x => (x & ENCODER_BIT) != 0);
            RawStop = data.Count;
            TotalFeet = EncoderCount / SampleRate;
        }

        public bool HasData => UnScaledRawData != null && UnScaledRawData.Length > 0;
        public long EncoderCount { get; set; }
        public double EncoderSpacingInch => Conversions.FEET_TO_INCHES / SampleRate;
        public double EncoderSpacingMm => EncoderSpacingInch * Conversions.INCHES_TO_MILLIMETERS;
        public long EndEncoder { get; set; }
        public double HorizontalCalFactor { get; set; }
        public DeviceType LaserType { get; set; }
        public double LeadInFeet { get; set; }
        public double LeadOutFeet { get; set; }
        public eODS ODS { get; set; }
        public long RawStart { get; set; }
        public long RawStop { get; set; }
        public double SampleRate { get; set; }
        /// <summary>
        /// Laser readings per foot.
        /// </summary>
        public double SampleRateLaser => TotalFeet > 0 && HasData ? UnScaledRawData.Length / TotalFeet : 0;
        public double ShiftFt { get; set; }
        public double SpatialHighPassCutoff { get; set; }
        public double SpatialLowPassCutoff { get; set; }
        public long StartEncoder { get; set; }
        public double TimeHighPassCutoff { get; set; }
        public double TimeLowPassCutoff { get; set; }
        public double TotalFeet { get; set; }
        public UnitSystem Units { get; set; } = UnitSystem.English;
        public ushort[] UnScaledRawData { get; set; } = new ushort[0];
        public double XOffset { get; set; }
        public double YOffset { get; set; }

        /// <summary>
        /// Turns the data end for end; lead-in and lead-out swap with it.
        /// </summary>
        public void Reverse()
        {
            UnScaledRawData = UnScaledRawData.Reverse().ToArray();
            long start = StartEncoder;
            StartEncoder = EncoderCount - EndEncoder;
            EndEncoder = EncoderCount - start;
            long rawStart = RawStart;
            RawStart = UnScaledRawData.Length - RawStop;
            RawStop = UnScaledRawData.Length - rawStart;
            double leadIn = LeadInFeet;
            LeadInFeet = LeadOutFeet;
            LeadOutFeet = leadIn;
        }

        /// <summary>
        /// The readings in inches; both optimizations give the same points.
        /// </summary>
        public ITexturePoint[] ScaledRawData(TexturePointOptimization tpo = TexturePointOptimization.Memory)
        {
            TextureTypes method = LaserType == DeviceType.Optocator180 ? TextureTypes.OPTOCATOR_180
                : LaserType == DeviceType.AR550 ? TextureTypes.AR_550 : TextureTypes.OPTOCATOR_125;
            double[] bridged = Bridge();
            var points = new ITexturePoint[UnScaledRawData.Length];
            for (int i = 0; i < points.Length; i++)
            {
                points[i] = new TexturePoint(method, UnScaledRawData[i], bridged[i]);
            }
            return points;
        }

        /// <summary>
        /// The raw words, little-endian, as the .adf constructor reads them.
        /// </summary>
        public byte[] Serialize()
        {
            return UnScaledRawData.SelectMany(BitConverter.GetBytes).ToArray();
        }

        /// <summary>
        /// One line per reading: its distance from the run start in feet and its value in inches.
        /// </summary>
        public void WriteSpatialCSV(string path, ref RaltalinData ad)
        {
            using (var sw = new StreamWriter(path))
            {
                sw.WriteLine("Distance (ft),Texture (in)");
                ITexturePoint[] points = ScaledRawData();
                double spacing = SampleRateLaser > 0 ? 1.0 / SampleRateLaser : 0;
                for (int i = 0; i < points.Length; i++)
                {
                    sw.WriteLine($"{i * spacing - LeadInFeet + ShiftFt},{points[i].ValueInch}");
                }
            }
        }

        /// <summary>
        /// One line per reading: its time from the run start in seconds at the run's average speed,
        /// and its value in inches.
        /// </summary>
        public void WriteTimeCSV(string path, ref RaltalinData ad)
        {
            double feetPerSecond = ad.Speeds.Average * Conversions.MPH_TO_FPS;
            using (var sw = new StreamWriter(path))
            {
                sw.WriteLine("Time (s),Texture (in)");
                ITexturePoint[] points = ScaledRawData();
                double spacing = SampleRateLaser > 0 ? 1.0 / SampleRateLaser : 0;
                for (int i = 0; i < points.Length; i++)
                {
                    sw.WriteLine($"{(feetPerSecond > 0 ? (i * spacing - LeadInFeet) / feetPerSecond : 0)},{points[i].ValueInch}");
                }
            }
        }

        private double ToInch(ushort raw)
        {
            return ((raw & VALUE_MASK) - _laserZero) / _laserScaleOneInch;
        }

        /// <summary>
        /// Readings in inches, alarm readings filled from their neighbours as the bridging says
        /// (None leaves them as read).
        /// </summary>
        private double[] Bridge()
        {
            double[] values = UnScaledRawData.Select(ToInch).ToArray();
            int[] good = Enumerable.Range(0, values.Length).Where(i => (UnScaledRawData[i] & ALARM_BIT) == 0).ToArray();
            if (_bridging == TextureBridging.None || good.Length < 2) { return values; }
            CubicSpline spline = _bridging == TextureBridging.CubicSpline
                ? new CubicSpline(good.Select(i => (double)i).ToArray(), good.Select(i => values[i]).ToArray()) : null;
            int next = 0;
            for (int i = 0; i < values.Length; i++)
            {
                while (next < good.Length && good[next] < i) { next++; }
                if (next < good.Length && good[next] == i) { continue; }
                int before = next > 0 ? good[next - 1] : good[0];
                int after = next < good.Length ? good[next] : good[good.Length - 1];
                switch (_bridging)
                {
                    case TextureBridging.Hold:
                        values[i] = values[before];
                        break;
                    case TextureBridging.Linear:
                        values[i] = before == after ? values[before] : Linear.InterpolateBetween(before, values[before], after, values[after], i);
                        break;
                    default:
                        values[i] = spline.Interpolate(i);
                        break;
                }
            }
            return values;
        }

        private class TexturePoint : ITexturePoint
        {
            private readonly double _valueInch;

            internal TexturePoint(TextureTypes method, ushort raw, double valueInch)
            {
                ConversionMethod = method;
                RawValue = raw;
                _valueInch = valueInch;
            }

            public TextureTypes ConversionMethod { get; }
            public bool IsAlarm => (RawValue & ALARM_BIT) != 0;
            public bool IsEncoder => (RawValue & ENCODER_BIT) != 0;
            public ushort RawValue { get; }
            public double ValueInch => _valueInch;
            public double ValueMillimeters => _valueInch * Conversions.INCHES_TO_MILLIMETERS;
        }
    }
}
