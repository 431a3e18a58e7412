using System;
using System.IO;
using System.Text;

namespace ZaldaTix.Clarity.Api.IO
{
    /// <summary>
    /// Writes one profile in the main program's PPF layout, as its PPFReader reads it: "SPPF",
    /// the version, "TGPRW506" and the metadata offset (28); the offset of the elevations and -1;
    /// the metadata count and records (Int32 key, type 3 Int32 / 4 Single / 5 Double / 8 String,
    /// array length or -1, data length, description length 0, value); the elevations as singles;
    /// and "@@@". Distances are in metres and elevations in millimetres. Version 1.05 holds no
    /// double values, so its start position is stored in singles.
    /// </summary>
    public class PpfProfileWriter : ProfileWriter
    {
        // Metadata keys and unit codes of the main program's profile files.
        private const int OriginalFile = 0x109, VehicleID = 0x104, ProfilerOperatorName = 0x107, Roadway = 0x119,
            StateProvinceName = 0x12E, ProfileKeys = 0x136, StartLongitude = 0x13E, StartLatitude = 0x13F,
            NumLongChannels = 0x200, NumLongPoints = 0x202, SampleInterval = 0x204, LongSensorNames = 0x208,
            StartLongitudeHighPrecision = 0x21F, StartLatitudeHighPrecision = 0x220,
            LongUnit = 0x300, ElevationUnit = 0x301, SensorSpacingUnit = 0x304;
        private const int Millimeters = 5, Meters = 7;
        private const int MetadataOffset = 28;

        private readonly string _version;

        public PpfProfileWriter(string path, string version) : base(path)
        {
            _version = version;
        }

        protected override void Write(Stream stream, PavementImageInfo info, float[] positions, float[] elevations, string name)
        {
            using var metadata = new MemoryStream();
            using (var writer = new BinaryWriter(metadata, Encoding.ASCII, true))
            {
                // The count comes first; it is written over this place holder once known.
                writer.Write(0);
                int count = 0;
                float interval = positions.Length > 1 ? positions[1] - positions[0] : 0;
                count += WriteInt32(writer, NumLongChannels, 1);
                count += WriteInt32(writer, NumLongPoints, elevations.Length);
                count += WriteSingle(writer, SampleInterval, interval);
                count += WriteInt32(writer, LongUnit, Meters);
                count += WriteInt32(writer, ElevationUnit, Millimeters);
                count += WriteInt32(writer, SensorSpacingUnit, Meters);
                count += WriteStrings(writer, LongSensorNames, name);
                count += WriteStrings(writer, ProfileKeys, Guid.NewGuid().ToString("D"));
                count += WriteString(writer, OriginalFile, info.FileName);
                count += WriteString(writer, VehicleID, info.VehicleName);
                count += WriteString(writer, ProfilerOperatorName, info.OperatorName);
                count += WriteString(writer, Roadway, info.RouteName);
                count += WriteString(writer, StateProvinceName, info.StateName);
                if (!double.IsNaN(info.GpsLatitude) && !double.IsNaN(info.GpsLongitude))
                {
                    if (_version == "1.05")
                    {
                        count += WriteSingle(writer, StartLatitude, (float)info.GpsLatitude);
                        count += WriteSingle(writer, StartLongitude, (float)info.GpsLongitude);
                    }
                    else
                    {
                        count += WriteDouble(writer, StartLatitudeHighPrecision, info.GpsLatitude);
                        count += WriteDouble(writer, StartLongitudeHighPrecision, info.GpsLongitude);
                    }
                }
                writer.Flush();
                metadata.Position = 0;
                writer.Write(count);
            }

            using var output = new BinaryWriter(stream, Encoding.ASCII, true);
            output.Write(Encoding.ASCII.GetBytes("SPPF" + _version + "TGPRW506"));
            output.Write(MetadataOffset);
            output.Write((int)(MetadataOffset + metadata.Length));
            output.Write(-1);
            output.Write(metadata.ToArray());
            foreach (float elevation in elevations)
            {
                output.Write(elevation * 1000);
            }
            output.Write(Encoding.ASCII.GetBytes("@@@"));
        }

        private static int WriteInt32(BinaryWriter writer, int key, int value)
        {
            WriteRecord(writer, key, 3, -1, 1);
            writer.Write(value);
            return 1;
        }

        private static int WriteSingle(BinaryWriter writer, int key, float value)
        {
            WriteRecord(writer, key, 4, -1, 1);
            writer.Write(value);
            return 1;
        }

        private static int WriteDouble(BinaryWriter writer, int key, double value)
        {
            WriteRecord(writer, key, 5, -1, 1);
            writer.Write(value);
            return 1;
        }

        private static int WriteString(BinaryWriter writer, int key, string value)
        {
            WriteRecord(writer, key, 8, -1, value.Length);
            writer.Write(Encoding.ASCII.GetBytes(value));
            return 1;
        }

        /// <summary>A one-item string array (items are separated by tabs).</summary>
        private static int WriteStrings(BinaryWriter writer, int key, string value)
        {
            WriteRecord(writer, key, 8, 1, value.Length);
            writer.Write(Encoding.ASCII.GetBytes(value));
            return 1;
        }

        private static void WriteRecord(BinaryWriter writer, int key, int type, int arrayLength, int dataLength)
        {
            writer.Write(key);
            writer.Write(type);
            writer.Write(arrayLength);
            writer.Write(dataLength);
            writer.Write(0);
        }
    }
}
