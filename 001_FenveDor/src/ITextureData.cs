/*
 * Contract for one texture data set: raw unscaled ushort samples with an encoder range, raw start
 * and stop, time and spatial filter cutoffs, offsets, units and device settings. It also has
 * operations to reverse the data, scale it into ITexturePoint values, serialize it to bytes and
 * write time-based or spatial CSV files.
 */
using System;
using UnitsLib;

namespace FenveDor
{
    public interface ITextureData
    {
        bool HasData { get; }
        long EncoderCount { get; set; }
        double EncoderSpacingInch { get; }
        double EncoderSpacingMm { get; }
        long EndEncoder { get; set; }
        double HorizontalCalFactor { get; set; }
        DeviceType LaserType { get; set; }
        double LeadInFeet { get; set; }
        double LeadOutFeet { get; set; }
        eODS ODS { get; set; }
        long RawStart { get; set; }
        long RawStop { get; set; }
        double SampleRate { get; set; }
        double SampleRateLaser { get; }
        double ShiftFt { get; set; }
        double SpatialHighPassCutoff { get; set; }
        double SpatialLowPassCutoff { get; set; }
        long StartEncoder { get; set; }
        double TimeHighPassCutoff { get; set; }
        double TimeLowPassCutoff { get; set; }
        double TotalFeet { get; set; }
        UnitSystem Units { get; set; }
        ushort[] UnScaledRawData { get; set; }
        double XOffset { get; set; }
        double YOffset { get; set; }

        void Reverse();

        /// <summary>
        /// Defaults to Memory, so a caller wanting the Speed variant must pass it explicitly.
        /// </summary>
        ITexturePoint[] ScaledRawData(TexturePointOptimization tpo = TexturePointOptimization.Memory);
        byte[] Serialize();
        void WriteSpatialCSV(string path, ref RaltalinData ad);
        void WriteTimeCSV(string path, ref RaltalinData ad);
    }
}
