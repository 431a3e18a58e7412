namespace ZaldaTix.Clarity.Api
{
    public interface IClarityImageFactory
    {
        /// <summary>
        /// Builds the image from uncompressed 8-bit intensity pixels of the header's width and
        /// length; null when there are none or their count does not match.
        /// </summary>
        IClarityImage? Create(byte[] data, IntensityInfo info);
    }
}
