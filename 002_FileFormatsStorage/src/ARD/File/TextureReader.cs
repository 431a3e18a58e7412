/*
 * Decodes one texture entry into a TextureDataMemory. The entry holds a length-prefixed header,
 * then 16-bit words written high byte first. In those words 0xFFFF marks the start and end of the
 * run, and bit 0x40 of the high byte flags an encoder pulse. The start and end marks become
 * encoder references, falling back to the metadata triggers and shifted by the optional offset.
 * Lead-in, lead-out and total feet follow from the feet per trigger.
 */
using System;
using System.Collections.Generic;
using System.IO;
using FenveDor;
using FileFormatsStorage.ARD.Header;
using FileFormatsStorage.Packets;
using FileFormatsStorage.Packets.SevenByte;
using UnitsLib;

namespace FileFormatsStorage.ARD.File
{
    class TextureReader
    {
        internal static ITextureData Read(eODS ods, MemoryStream ms, MetadataHeader meta, double offset = 0d, ValueOverrides vo = null)
        {
            ms.Seek(0L, SeekOrigin.Begin);
            var lengthBytes = new byte[2];
            ms.Read(lengthBytes, 0, lengthBytes.Length);
            // The header length is read with BitConverter, in machine byte order, while the data
            // words below are assembled high byte first.
            var headerBytes = new byte[BitConverter.ToUInt16(lengthBytes, 0)];
            ms.Read(headerBytes, 0, headerBytes.Length);
            var tx = TextureHeader.Deserialize(headerBytes, vo);

            //The TriggersPerFoot in the texture header itself takes precedence over the value in the metadata.
            var feetPerTrigger = 1 / (tx.TriggersPerFoot > 0 ? tx.TriggersPerFoot : meta.TriggersPerFoot);
            var scaleFactor = meta.HorizontalCalibrationFactor;
            var systemOffsetMeters = meta.SystemOffsetMeter;

            // The constructor gets triggers per foot back as 1 / feetPerTrigger.
            ITextureData td = new TextureDataMemory(ods, tx.LaserType, scaleFactor, 1 / feetPerTrigger,
                tx.XOffset, tx.YOffset, tx.LaserScaleOneInch, tx.LaserZero);

            var wordBytes = new byte[2];

            // Sizes the list for the remaining words less the two marker words; e.g. 2004 bytes
            // left give 1000.
            var capacity = (int) ((ms.Length - ms.Position) / 2) - 2;
            if (capacity < 0)
                capacity = 0;
            var data = new List<ushort>(capacity); // Creates a list of the required size, preventing overhead when executing list.Add

            var foundStartingPoint = false;
            var foundEndingPoint = false;
            var encoders = 0;
            var lastRawData = 0;
            long startReference = 0, endReference = 0;
            long startRawReference = 0, endRawReference = 0;
            var indexes = new List<int>(encoders);
            while (ms.Position < ms.Length)
            {
                ms.Read(wordBytes, 0, wordBytes.Length);
                var point = (ushort) ((wordBytes[0] << 8) | wordBytes[1]);

                if ((wordBytes[0] == 0xFF) && (wordBytes[1] == 0xFF))
                {
                    // Start point |= 0xffff end point
                    if (foundStartingPoint == false)
                    {
                        startReference = encoders;
                        startRawReference = data.Count;
                        foundStartingPoint = true;
                    }
                    else
                    {
                        endReference = encoders;
                        endRawReference = data.Count;
                        foundEndingPoint = true;
                    }
                }
                else
                {
                    data.Add(point);

                    // indexes records the data count just after each pulse word, so indexes[k] is
                    // the raw position following pulse k, and lastRawData ends at the last pulse.
                    if ((wordBytes[0] & 0x40) != 0)
                    {
                        indexes.Add(data.Count);
                        encoders++;
                        lastRawData = data.Count;
                    }
                }
            }

            // Without a start marker, the metadata trigger is used; its index is clamped to the
            // last encoder pulse, as the end index is.
            if (!foundStartingPoint)
            {
                startReference = (long) Math.Round(meta.BeginningTrigger);
                startRawReference = indexes[(int) (Math.Min(startReference, indexes.Count - 1))];
            }

            if (!foundEndingPoint)
            {
                endReference = (long) Math.Round(meta.EndingTrigger);
                endRawReference = indexes[(int) (Math.Min(endReference, indexes.Count - 1))];
            }

            // E.g. a start of 100 and an offset of 30.4 give a start of 70. A start or end that
            // goes below zero is clamped to 0, and each raw index is clamped to the last pulse.
            var traceOffset = (long) Math.Round(offset);
            if ((traceOffset != 0) && (indexes.Count > 0))
            {
                startReference -= traceOffset;
                if (startReference < 0) startReference = 0;
                startRawReference = indexes[(int) (Math.Min(startReference, indexes.Count - 1))];

                endReference -= traceOffset;
                if (endReference < 0) endReference = 0;
                endRawReference = indexes[(int) (Math.Min(endReference, indexes.Count - 1))];
            }

            // Words after the last encoder pulse are dropped.
            data.RemoveRange(lastRawData, data.Count - lastRawData);

            //if a starting point is not found, setting it to 0 here will save all data
            if (!foundStartingPoint)
                td.StartEncoder = 0;

            //if an ending point is not found, setting it to the encoder count here will save all data
            if (td.EndEncoder == 0)
                td.EndEncoder = encoders;

            // Converts the header YOffset from millimetres and the system offset from metres to
            // feet.
            var offsetFt = tx.YOffset * Conversions.MILLIMETERS_TO_FEET + systemOffsetMeters * Conversions.METERS_TO_FEET;

            td.UnScaledRawData = data.ToArray();
            td.StartEncoder = startReference;
            td.EndEncoder = endReference;
            // E.g. 4 triggers per foot give 0.25 ft per trigger, so 1000 pulses span 250 ft.
            td.TotalFeet = encoders * feetPerTrigger;
            td.RawStart = startRawReference;
            td.RawStop = endRawReference;

            td.LeadInFeet = feetPerTrigger * td.StartEncoder;
            // E.g. an end encoder of 950 out of 1000 at 0.25 ft leaves 12.5 ft of lead-out; a
            // negative result is set to 0.
            td.LeadOutFeet = feetPerTrigger * (encoders - td.EndEncoder);
            td.ShiftFt = -feetPerTrigger + offsetFt;
            if (td.LeadOutFeet < 0)
                td.LeadOutFeet = 0;
            td.EncoderCount = encoders;

            return td;
        }

    }
}
