using System;

namespace ZaldaTix.Clarity.Api
{
    /// <summary>
    /// The header of a pavement scan: PsiParser.ParseHeader fills it from a PSI file and
    /// CrgFileReader.ReadInfo from an OpenCRG file. Lengths are in metres and the speed in metres
    /// per second, as the header stores them; NaN coordinates mean no GPS fix.
    /// </summary>
    public class PavementImageInfo
    {
        public string FileName { get; set; } = "";
        public string FileVersion { get; set; } = "";
        public string SoftwareVersion { get; set; } = "";
        public string StateName { get; set; } = "";
        public string RouteName { get; set; } = "";
        public float Heading { get; set; }
        public byte LaneIndex { get; set; }
        public uint FileSerialNumber { get; set; }
        public double GpsLongitude { get; set; } = double.NaN;
        public double GpsLatitude { get; set; } = double.NaN;
        public float DmiReading { get; set; }
        public DateTimeOffset CollectionTimestamp { get; set; }
        public DateTimeOffset CreationTimestamp { get; set; }
        public DateTimeOffset ImportTimestamp { get; set; }
        public uint MetadataDataSize { get; set; }
        public float Speed { get; set; }
        public string VehicleName { get; set; } = "";
        public string OperatorName { get; set; } = "";
        public string ContractorName { get; set; } = "";
        public string SensorSystem { get; set; } = "";
        public string ReservedItem { get; set; } = "";

        /// <summary>The intensity (2D) fields.</summary>
        public IntensityInfo IntensityHeaders { get; } = new IntensityInfo();

        /// <summary>The range (3D) fields.</summary>
        public RangeInfo RangeHeaders { get; } = new RangeInfo();
    }
}
