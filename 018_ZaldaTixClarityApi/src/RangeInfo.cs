namespace ZaldaTix.Clarity.Api
{
    /// <summary>
    /// Range (3D) header fields. ParseHeader fills them from header span offsets 116–151 and 323.
    /// The invalid pixel value marks samples with no data, and ToRegistered turns samples equal to
    /// its invalidValue argument into NaN. The resolutions and baseline are stored exactly as read;
    /// nothing in this class checks their range.
    /// </summary>
    public class RangeInfo
    {
        /// <summary>
        /// Gets or sets the method used to store 3D data.
        /// </summary>
        public PixelStorage3d PixelStorage3d { get; set; }

        /// <summary>
        /// Gets or sets the compression technique used for the data stored in the range file.
        /// </summary>
        public Codec3d Codec3d { get; set; }

        /// <summary>
        /// Gets or sets the longitudinal resolution of the 3D image, in meters per pixel.
        /// </summary>
        public float LongitudinalResolution3d { get; set; }

        /// <summary>
        /// Gets or sets the transverse resolution of the 3D image, in meters per pixel.
        /// </summary>
        public float TransverseResolution3d { get; set; }

        /// <summary>
        /// Gets or sets the vertical resolution of the 3D image, in meters per pixel.
        /// </summary>
        public float VerticalResolution3d { get; set; }

        /// <summary>
        /// Gets or sets the width of the 3D image, in pixels.
        /// </summary>
        public uint Width3d { get; set; }

        /// <summary>
        /// Gets or sets the length of the 3D image, in pixels.
        /// </summary>
        public uint Length3d { get; set; }

        /// <summary>
        /// Gets or sets the number of bits required to store data in the range file.
        /// </summary>
        public DataBitDepth3d DataBitDepth3d { get; set; }

        /// <summary>
        /// Gets or sets the size of the data stored in the 3D file, in bytes.
        /// </summary>
        public uint DataSize3d { get; set; }

        /// <summary>
        /// Gets or sets the range file compression factor.
        /// </summary>
        public float CompressionQuality3d { get; set; }

        /// <summary>
        /// Gets or sets the range file registration type.
        /// </summary>
        public Registration3d Registration3d { get; set; }

        /// <summary>
        /// Gets or sets the maximum distance between the surface and sensor, in meters.
        /// </summary>
        public float BaselineRangeValue { get; set; }

        /// <summary>
        /// Gets or sets the reserved value representing pixels without valid data.
        /// </summary>
        public ushort InvalidPixelValue3d { get; set; }
    }
}
