namespace ZaldaTix.Clarity.Api.IO
{
    /// <summary>
    /// Creates the readers of a PSI file's stored intensity and range blocks, decoding each by the
    /// codec its header names.
    /// </summary>
    public interface IImageReaderFactory
    {
        IIntensityReader CreateIntensityReader(byte[] block, IntensityInfo info);
        IRangeReader CreateRangeReader(byte[] block, RangeInfo info);
    }
}
