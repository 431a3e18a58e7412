namespace ZaldaTix.Clarity.Api
{
    /// <summary>
    /// Intensity (2D) header fields, the counterpart of <see cref="RangeInfo"/>. ParseHeader fills
    /// them from header span offsets 89–115 and 322.
    /// </summary>
    public class IntensityInfo
    {
        /// <summary>Gets or sets the method used to store 2D data.</summary>
        public PixelStorage2d PixelStorage2d { get; set; }

        /// <summary>Gets or sets the compression technique used for the intensity data.</summary>
        public Codec2d Codec2d { get; set; }

        /// <summary>Gets or sets the longitudinal resolution of the 2D image, in meters per pixel.</summary>
        public float LongitudinalResolution2d { get; set; }

        /// <summary>Gets or sets the transverse resolution of the 2D image, in meters per pixel.</summary>
        public float TransverseResolution2d { get; set; }

        /// <summary>Gets or sets the width of the 2D image, in pixels.</summary>
        public uint Width2d { get; set; }

        /// <summary>Gets or sets the length of the 2D image, in pixels.</summary>
        public uint Length2d { get; set; }

        /// <summary>Gets or sets the number of bits per intensity pixel.</summary>
        public DataBitDepth2d DataBitDepth2d { get; set; }

        /// <summary>Gets or sets the size of the intensity data stored in the file, in bytes.</summary>
        public uint DataSize2d { get; set; }

        /// <summary>Gets or sets the intensity compression factor.</summary>
        public float CompressionQuality2d { get; set; }

        /// <summary>Gets or sets the reserved value representing pixels without valid data.</summary>
        public byte InvalidPixelValue2d { get; set; }
    }
}
