using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using Analysis.Interpolation;
using UnitsLib;

namespace FenveDor
{
    /// <summary>
    /// Texture laser data held in memory as the raw 16-bit words of the sensor: the low 14 bits
    /// are the reading, bit 14 (0x4000) marks an encoder pulse and bit 15 (0x8000) an invalid
    /// reading; 0xFFFF words mark the start and the end of the run.
    /// </summary>
    [Serializable]
    public class TextureDataMemory : ITextureData
    {
        private const ushort ENCODER_BIT = 0x4000;
        private const ushort ALARM_BIT = 0x8000;
        private const ushort VALUE_MASK = 0x3FFF;
        private const ushort MARKER = 0xFFFF;

        private readonly double _triggersPerFoot;
        private readonly double _laserScaleOneInch;
        private readonly double _laserZero;

        /// <summary>
        /// Laser counts per inch and the count at zero height come from the texture header.
        /// </summary>
        public TextureDataMemory(eODS ods, DeviceType laserType, double horizontalCalFactor, double triggersPerFoot,
            double xOffset, double yOffset, double laserScaleOneInch, double laserZero)
        {
            ODS = ods;
            LaserType = laserType;
            HorizontalCalFactor = horizontalCalFactor;
            _triggersPerFoot = triggersPerFoot;
            XOffset = xOffset;
            YOffset = yOffset;
            _laserScaleOneInch = laserScaleOneInch;
            _laserZero = laserZero;
            UnScaledRawData = new ushort[0];
            Units = UnitSystem.English;
        }

        /// <summary>
        /// Reads the words of a texture entry written by Serialize, for the run's trigger
        /// spacing, and fills invalid readings as bridging says.
        /// </summary>
        public TextureDataMemory(ref RaltalinData ad, MemoryStream ms, TextureBridging bridging, bool english)
            : this(eODS.None, DeviceType.Undefined, ad.HorizontalCalFactor, 1 / ad.FeetPerTrigger, 0, 0, 1, 0)
        {
            Units = english ? UnitSystem.English : UnitSystem.Metric;
            var words = new List<ushort>();
            var marks = new List<long>();
            var pair = new byte[2];
            while (ms.Read(pair, 0, 2) == 2)
            {
                ushort w = (ushort)((pair[0] << 8) | pair[1]);
                if (w == MARKER)
                {
                    marks.Add(words.Count);
                    continue;
                }
                words.Add(w);
                if ((w & ENCODER_BIT) != 0) EncoderCount++;
            }
            UnScaledRawData = words.ToArray();
            RawStart = marks.Count > 0 ? marks[0] : 0;
            RawStop = marks.Count > 1 ? marks[marks.Count - 1] : words.Count;
            StartEncoder = EncodersBefore(RawStart);
            EndEncoder = EncodersBefore(RawStop);
            TotalFeet = EncoderCount * ad.FeetPerTrigger;
            LeadInFeet = StartEncoder * ad.FeetPerTrigger;
            LeadOutFeet = (EncoderCount - EndEncoder) * ad.FeetPerTrigger;
            Bridge(bridging);
        }

        public bool HasData => UnScaledRawData != null && UnScaledRawData.Length > 0;
        public long EncoderCount { get; set; }
        public double EncoderSpacingInch => Conversions.FEET_TO_INCHES / _triggersPerFoot;
        public double EncoderSpacingMm => EncoderSpacingInch * Conversions.INCHES_TO_MILLIMETERS;
        public long EndEncoder { get; set; }
        public double HorizontalCalFactor { get; set; }
        public DeviceType LaserType { get; set; }
        public double LeadInFeet { get; set; }
        public double LeadOutFeet { get; set; }
        public eODS ODS { get; set; }
        public long RawStart { get; set; }
        public long RawStop { get; set; }
        /// <summary>
        /// Laser readings per second.
        /// </summary>
        public double SampleRate { get; set; }
        /// <summary>
        /// Laser readings per foot of travel.
        /// </summary>
        public double SampleRateLaser => TotalFeet > 0 ? UnScaledRawData.Length / TotalFeet : 0;
        public double ShiftFt { get; set; }
        public double SpatialHighPassCutoff { get; set; }
        public double SpatialLowPassCutoff { get; set; }
        public long StartEncoder { get; set; }
        public double TimeHighPassCutoff { get; set; }
        public double TimeLowPassCutoff { get; set; }
        public double TotalFeet { get; set; }
        public UnitSystem Units { get; set; }
        public ushort[] UnScaledRawData { get; set; }
        public double XOffset { get; set; }
        public double YOffset { get; set; }

        private long EncodersBefore(long rawIndex)
        {
            long n = 0;
            for (long i = 0; i < rawIndex && i < UnScaledRawData.Length; i++)
                if ((UnScaledRawData[i] & ENCODER_BIT) != 0) n++;
            return n;
        }

        private TextureTypes ConversionMethod
        {
            get
            {
                switch (LaserType)
                {
                    case DeviceType.Optocator180: return TextureTypes.OPTOCATOR_180;
                    case DeviceType.AR550: return TextureTypes.AR_550;
                    default: return TextureTypes.OPTOCATOR_125;
                }
            }
        }

        /// <summary>
        /// Replaces invalid readings by the last valid one (Hold), by the line or the spline
        /// through the valid ones; None leaves them.
        /// </summary>
        private void Bridge(TextureBridging bridging)
        {
            if (bridging == TextureBridging.None) return;
            int[] valid = Enumerable.Range(0, UnScaledRawData.Length).Where(i => (UnScaledRawData[i] & ALARM_BIT) == 0).ToArray();
            if (valid.Length < 2) return;
            double[] x = valid.Select(i => (double)i).ToArray();
            double[] y = valid.Select(i => (double)(UnScaledRawData[i] & VALUE_MASK)).ToArray();
            CubicSpline spline = bridging == TextureBridging.CubicSpline ? new CubicSpline(x, y) : null;
            int k = 0;
            for (int i = 0; i < UnScaledRawData.Length; i++)
            {
                while (k < valid.Length - 1 && valid[k + 1] <= i) k++;
                ushort w = UnScaledRawData[i];
                if ((w & ALARM_BIT) == 0) continue;
                double v;
                if (bridging == TextureBridging.Hold || i < valid[0])
                    v = y[i < valid[0] ? 0 : k];
                else if (bridging == TextureBridging.Linear)
                    v = k < valid.Length - 1 ? Linear.InterpolateBetween(x[k], y[k], x[k + 1], y[k + 1], i) : y[k];
                else
                    v = spline.Interpolate(i);
                UnScaledRawData[i] = (ushort)((w & ENCODER_BIT) | ((ushort)Math.Max(0, Math.Min(VALUE_MASK, Math.Round(v)))));
            }
        }

        /// <summary>
        /// The readings in inches and millimeters. Speed works them out at once, Memory each
        /// time they are read.
        /// </summary>
        public ITexturePoint[] ScaledRawData(TexturePointOptimization tpo = TexturePointOptimization.Memory)
        {
            TextureTypes method = ConversionMethod;
            return UnScaledRawData.Select(w => (ITexturePoint)new TexturePoint(w, method, _laserScaleOneInch, _laserZero, tpo == TexturePointOptimization.Speed)).ToArray();
        }

        /// <summary>
        /// Turns the data end for end; the start and end bounds and the lead-in and lead-out
        /// swap over.
        /// </summary>
        public void Reverse()
        {
            Array.Reverse(UnScaledRawData);
            long start = StartEncoder, rawStart = RawStart;
            StartEncoder = EncoderCount - EndEncoder;
            EndEncoder = EncoderCount - start;
            RawStart = UnScaledRawData.Length - RawStop;
            RawStop = UnScaledRawData.Length - rawStart;
            double leadIn = LeadInFeet;
            LeadInFeet = LeadOutFeet;
            LeadOutFeet = leadIn;
        }

        /// <summary>
        /// The raw words, big-endian, with 0xFFFF at the start and at the end of the run.
        /// </summary>
        public byte[] Serialize()
        {
            var ms = new MemoryStream();
            for (long i = 0; i <= UnScaledRawData.Length; i++)
            {
                if (i == RawStart || i == RawStop)
                {
                    ms.WriteByte(0xFF);
                    ms.WriteByte(0xFF);
                }
                if (i == UnScaledRawData.Length) break;
                ms.WriteByte((byte)(UnScaledRawData[i] >> 8));
                ms.WriteByte((byte)UnScaledRawData[i]);
            }
            return ms.ToArray();
        }

        /// <summary>
        /// One line per reading: feet from the start of the run (by encoder pulses) and inches.
        /// </summary>
        public void WriteSpatialCSV(string path, ref RaltalinData ad)
        {
            double feetPerEncoder = 1 / _triggersPerFoot;
            using (var sw = new StreamWriter(path))
            {
                sw.WriteLine("Feet,Inches");
                long encoders = 0;
                foreach (ITexturePoint p in ScaledRawData())
                {
                    if (p.IsEncoder) encoders++;
                    sw.WriteLine("{0},{1}", (encoders - StartEncoder) * feetPerEncoder + ShiftFt, p.ValueInch);
                }
            }
        }

        /// <summary>
        /// One line per reading: seconds at SampleRate and inches.
        /// </summary>
        public void WriteTimeCSV(string path, ref RaltalinData ad)
        {
            using (var sw = new StreamWriter(path))
            {
                sw.WriteLine("Seconds,Inches");
                ITexturePoint[] points = ScaledRawData();
                for (int i = 0; i < points.Length; i++)
                    sw.WriteLine("{0},{1}", SampleRate > 0 ? (i - RawStart) / SampleRate : 0, points[i].ValueInch);
            }
        }

        [Serializable]
        private class TexturePoint : ITexturePoint
        {
            private readonly double _scale;
            private readonly double _zero;
            private readonly double? _inch;

            public TexturePoint(ushort raw, TextureTypes method, double scale, double zero, bool precompute)
            {
                RawValue = raw;
                ConversionMethod = method;
                _scale = scale;
                _zero = zero;
                if (precompute) _inch = Inches;
            }

            private double Inches => ((RawValue & VALUE_MASK) - _zero) / _scale;

            public TextureTypes ConversionMethod { get; private set; }
            public bool IsAlarm => (RawValue & ALARM_BIT) != 0;
            public bool IsEncoder => (RawValue & ENCODER_BIT) != 0;
            public ushort RawValue { get; private set; }
            public double ValueInch => _inch ?? Inches;
            public double ValueMillimeters => ValueInch * Conversions.INCHES_TO_MILLIMETERS;
        }
    }
}
