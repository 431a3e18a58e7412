/*
 * Decodes the fixed-layout header of a PSI file from raw bytes into a PavementImageInfo, and reads
 * typed metadata values from a BinaryReader. ParseHeader reads fixed offsets, passes text fields
 * to GetPrintableString and time fields to ParseTimestamp, and fills the general, intensity and
 * range header objects on the target. ReadMetadataScalar and ReadMetadataArray choose the read
 * width from the runtime type of the Metadata object they receive. Before byte-counted reads they
 * call EnsureAvailable, so a seekable stream that is too short fails before anything is allocated.
 * The class keeps no state between calls.
 */
using System;
using System.Globalization;
using System.IO;
using System.Text;

namespace ZaldaTix.Clarity.Api
{
    public static class PsiParser
    {
        /// <summary>
        /// Offsets below are relative to span, which begins after the three tag bytes, so span
        /// offset k is input offset k + 3. The last field ends at span offset 582, so input needs
        /// at least 585 bytes or Slice throws. BitConverter reads numeric fields in the machine's
        /// byte order.
        /// </summary>
        public static void ParseHeader(PavementImageInfo target, ReadOnlySpan<byte> input)
        {
            string tagValue = GetPrintableString(input.Slice(0, 3));
            // On a tag mismatch the method returns without writing any property, so target keeps
            // the values it already held; the comparison ignores case, so "PSI" also passes.
            if (!tagValue.Equals("psi", StringComparison.OrdinalIgnoreCase))
                return;

            ReadOnlySpan<byte> span = input[3..];
            target.FileVersion = GetPrintableString(span.Slice(0, 4));
            // Text fields are not packed end to end: the version occupies span bytes 0 to 3 and
            // this field starts at 5, and single bytes are likewise left at 13, 16 and 29.
            target.SoftwareVersion = GetPrintableString(span.Slice(5, 8));
            target.StateName = GetPrintableString(span.Slice(14, 2));
            target.RouteName = GetPrintableString(span.Slice(17, 12));
            target.Heading = BitConverter.ToSingle(span.Slice(30, 4));
            target.LaneIndex = span[34];
            target.FileSerialNumber = BitConverter.ToUInt32(span.Slice(35, 4));
            target.GpsLongitude = BitConverter.ToDouble(span.Slice(39, 8));
            target.GpsLatitude = BitConverter.ToDouble(span.Slice(47, 8));
            target.DmiReading = BitConverter.ToSingle(span.Slice(55, 4));

            // This format yields exactly 29 characters, counting a six-character offset such as
            // +hh:mm, which matches both 29-byte timestamp slices.
            string tsFormat = "yyyy-MM-ddTHH:mm:ss.fffzzz";
            target.CollectionTimestamp = ParseTimestamp(span.Slice(59, 29), tsFormat);

            target.IntensityHeaders.PixelStorage2d = (PixelStorage2d)span[89];
            target.IntensityHeaders.Codec2d = (Codec2d)span[90];
            target.IntensityHeaders.LongitudinalResolution2d = BitConverter.ToSingle(span.Slice(91, 4));
            target.IntensityHeaders.TransverseResolution2d = BitConverter.ToSingle(span.Slice(95, 4));
            target.IntensityHeaders.Width2d = BitConverter.ToUInt32(span.Slice(99, 4));
            target.IntensityHeaders.Length2d = BitConverter.ToUInt32(span.Slice(103, 4));
            target.IntensityHeaders.DataBitDepth2d = (DataBitDepth2d)span[107];
            target.IntensityHeaders.DataSize2d = BitConverter.ToUInt32(span.Slice(108, 4));
            target.IntensityHeaders.CompressionQuality2d = BitConverter.ToSingle(span.Slice(112, 4));
            // This is read from span offset 322, after the general fields, rather than next to the
            // other intensity fields.
            target.IntensityHeaders.InvalidPixelValue2d = span[322];

            target.RangeHeaders.PixelStorage3d = (PixelStorage3d)span[116];
            target.RangeHeaders.Codec3d = (Codec3d)span[117];
            target.RangeHeaders.LongitudinalResolution3d = BitConverter.ToSingle(span.Slice(118, 4));
            target.RangeHeaders.TransverseResolution3d = BitConverter.ToSingle(span.Slice(122, 4));
            target.RangeHeaders.VerticalResolution3d = BitConverter.ToSingle(span.Slice(126, 4));
            target.RangeHeaders.Width3d = BitConverter.ToUInt32(span.Slice(130, 4));
            target.RangeHeaders.Length3d = BitConverter.ToUInt32(span.Slice(134, 4));
            target.RangeHeaders.DataBitDepth3d = (DataBitDepth3d)span[138];
            target.RangeHeaders.DataSize3d = BitConverter.ToUInt32(span.Slice(139, 4));
            target.RangeHeaders.CompressionQuality3d = BitConverter.ToSingle(span.Slice(143, 4));
            target.RangeHeaders.Registration3d = (Registration3d)span[147];
            target.RangeHeaders.BaselineRangeValue = BitConverter.ToSingle(span.Slice(148, 4));
            // BitConverter.ToUInt16 uses only the first two bytes of this four-byte slice.
            target.RangeHeaders.InvalidPixelValue3d = BitConverter.ToUInt16(span.Slice(323, 4));

            target.MetadataDataSize = BitConverter.ToUInt32(span.Slice(152, 4));
            target.Speed = BitConverter.ToSingle(span.Slice(156, 4));
            target.CreationTimestamp = ParseTimestamp(span.Slice(160, 29), tsFormat);
            target.VehicleName = GetPrintableString(span.Slice(190, 32));
            target.OperatorName = GetPrintableString(span.Slice(223, 32));
            target.ContractorName = GetPrintableString(span.Slice(256, 32));
            target.SensorSystem = GetPrintableString(span.Slice(289, 32));

            target.ReservedItem = GetPrintableString(span.Slice(327, 255));
        }



        /// <summary>
        /// Numeric types read their fixed width and ignore byteLength, which only sizes the string
        /// case; a target that matches no case consumes no bytes and is left unchanged.
        /// </summary>
        public static void ReadMetadataScalar(BinaryReader reader, Metadata target, int byteLength)
        {
            switch (target)
            {
                case MetadataInt32 metadataInt32:
                    metadataInt32.Value = reader.ReadInt32();
                    break;
                case MetadataUInt8 metadataUInt8:
                    metadataUInt8.Value = reader.ReadByte();
                    break;
                case MetadataUInt32 metadataUInt32:
                    metadataUInt32.Value = reader.ReadUInt32();
                    break;
                case MetadataInt64 metadataInt64:
                    metadataInt64.Value = reader.ReadInt64();
                    break;
                case MetadataFloat32 metadataFloat32:
                    metadataFloat32.Value = reader.ReadSingle();
                    break;
                case MetadataFloat64 metadataFloat64:
                    metadataFloat64.Value = reader.ReadDouble();
                    break;
                case MetadataString metadataString:
                    EnsureAvailable(reader, byteLength);
                    byte[] buffer = reader.ReadBytes(byteLength);
                    // Every byte is decoded, so NULs or padding within byteLength stay in the
                    // string.
                    metadataString.Value = Encoding.ASCII.GetString(buffer);
                    break;
            }
        }

        public static void ReadMetadataArray(BinaryReader reader, Metadata target, int byteLength, int arrayLength)
        {
            switch (target)
            {
                case MetadataInt32Array metadataInt32Array:
                    // The product is formed as long so a large count cannot wrap int before the
                    // check; 600,000,000 eight-byte elements need 4,800,000,000 bytes, which is
                    // beyond int range.
                    EnsureAvailable(reader, (long)arrayLength * sizeof(int));
                    metadataInt32Array.Values = new int[arrayLength];
                    for (int i = 0; i < arrayLength; i++)
                        metadataInt32Array.Values[i] = reader.ReadInt32();
                    break;
                case MetadataUInt8Array metadataUInt8Array:
                    EnsureAvailable(reader, arrayLength);
                    metadataUInt8Array.Values = new byte[arrayLength];
                    for (int i = 0; i < arrayLength; i++)
                        metadataUInt8Array.Values[i] = reader.ReadByte();
                    break;
                case MetadataUInt32Array metadataUInt32Array:
                    EnsureAvailable(reader, (long)arrayLength * sizeof(uint));
                    metadataUInt32Array.Values = new uint[arrayLength];
                    for (int i = 0; i < arrayLength; i++)
                        metadataUInt32Array.Values[i] = reader.ReadUInt32();
                    break;
                case MetadataInt64Array metadataInt64Array:
                    EnsureAvailable(reader, (long)arrayLength * sizeof(long));
                    metadataInt64Array.Values = new long[arrayLength];
                    for (int i = 0; i < arrayLength; i++)
                        metadataInt64Array.Values[i] = reader.ReadInt64();
                    break;
                case MetadataFloat32Array metadataFloat32Array:
                    EnsureAvailable(reader, (long)arrayLength * sizeof(float));
                    metadataFloat32Array.Values = new float[arrayLength];
                    for (int i = 0; i < arrayLength; i++)
                        metadataFloat32Array.Values[i] = reader.ReadSingle();
                    break;
                case MetadataFloat64Array metadataFloat64Array:
                    EnsureAvailable(reader, (long)arrayLength * sizeof(double));
                    metadataFloat64Array.Values = new double[arrayLength];
                    for (int i = 0; i < arrayLength; i++)
                        metadataFloat64Array.Values[i] = reader.ReadDouble();
                    break;
                case MetadataStringArray metadataStringArray:
                    // This is checked alone first so a negative arrayLength is rejected even when
                    // adding byteLength would make the sum non-negative.
                    EnsureAvailable(reader, arrayLength);
                    EnsureAvailable(reader, (long)byteLength + arrayLength);
                    metadataStringArray.Values = new string[arrayLength];
                    // Each string ends with a NUL, so the text bytes plus one terminator per
                    // element are read; with arrayLength 2 and byteLength 5, the bytes a, b, 0, c,
                    // d, e, 0 give "ab" and "cde".
                    byte[] buffer = reader.ReadBytes(byteLength + arrayLength);
                    int index = 0;
                    int startIndex = 0;
                    for (int i = 0; i < buffer.Length; i++)
                    {
                        if (buffer[i] == 0)
                        {
                            metadataStringArray.Values[index] = Encoding.ASCII.GetString(buffer, startIndex, i - startIndex);
                            startIndex = i + 1;
                            index++;
                            // Splitting stops after arrayLength terminators, bytes after the last
                            // terminator are dropped, and elements whose terminator never appears
                            // stay null.
                            if (index == arrayLength)
                                break;
                        }
                    }
                    break;
            }
        }



        /// <summary>
        /// Only validates and reads nothing: a negative count throws InvalidDataException, and on a
        /// seekable stream a count larger than the bytes left after Position throws
        /// EndOfStreamException. Non-seekable streams skip the length check.
        /// </summary>
        private static void EnsureAvailable(BinaryReader reader, long count)
        {
            if (count < 0)
                throw new InvalidDataException("Metadata length is negative.");

            Stream stream = reader.BaseStream;
            if (stream.CanSeek && count > stream.Length - stream.Position)
                throw new EndOfStreamException();
        }

        /// <summary>
        /// Returns the first run of printable ASCII bytes (32 to 126). It skips leading control
        /// bytes and ends the run at the first NUL or the first non-printable byte after the run
        /// starts. For example, bytes 10, 'A', 'B', 10, 'C' give "AB".
        /// </summary>
        public static string GetPrintableString(ReadOnlySpan<byte> input)
        {
            int start = -1;
            int printableCount = 0;
            for (int i = 0; i < input.Length; i++)
            {
                if (input[i] == 0) break;
                if (input[i] > 31 && input[i] < 127)
                {
                    if (start == -1) start = i;
                    printableCount++;
                    continue;
                }
                if (printableCount > 0) break;
            }

            string output;
            if (printableCount > 0)
                output = Encoding.ASCII.GetString(input.Slice(start, printableCount));
            else
                output = "";
            return output;
        }

        /// <summary>
        /// Decodes the bytes as ASCII and parses them exactly against format with the invariant
        /// culture; when parsing fails the method returns default(DateTimeOffset) instead of
        /// throwing.
        /// </summary>
        public static DateTimeOffset ParseTimestamp(ReadOnlySpan<byte> input, string format)
        {
            char[] chars = new char[input.Length];
            Span<char> charsSpan = new Span<char>(chars);
            Encoding.ASCII.GetChars(input, charsSpan);
            DateTimeOffset.TryParseExact(charsSpan, format, CultureInfo.InvariantCulture, DateTimeStyles.None, out var result);
            return result;
        }
    }
}
