namespace ZaldaTix.Clarity.Api
{
    // The header codes of a pavement scan, each stored in one byte. The sets follow the validation
    // texts in Resources: pixel storage must be 0 (row by row), the 2D depth 8 bits, the 2D codec
    // one of five and the 3D codec one of four values, the 3D depth one of four, and the
    // registration 0 (none) or 1 (ideal plane).

    public enum PixelStorage2d : byte
    {
        Row = 0,
    }

    public enum Codec2d : byte
    {
        Uncompressed = 0,
        Zip = 1,
        Jpeg = 2,
        Jpeg2000 = 3,
        Png = 4,
    }

    public enum DataBitDepth2d : byte
    {
        Bits8 = 8,
    }

    public enum PixelStorage3d : byte
    {
        Row = 0,
    }

    public enum Codec3d : byte
    {
        Uncompressed = 0,
        Zip = 1,
        Jpeg2000 = 2,
        /// <summary>An OpenCRG file, read whole by the OpenCRG library.</summary>
        OpenCrgUncompressed = 3,
    }

    public enum DataBitDepth3d : byte
    {
        Bits8 = 8,
        Bits12 = 12,
        Bits16 = 16,
        Bits32 = 32,
    }

    public enum Registration3d : byte
    {
        None = 0,
        IdealPlane = 1,
    }
}
