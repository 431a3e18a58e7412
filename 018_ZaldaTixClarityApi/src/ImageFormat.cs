namespace ZaldaTix.Clarity.Api
{
    /// <summary>How an <see cref="IClarityImage"/> is written.</summary>
    public enum ImageFormat
    {
        /// <summary>Every pixel kept: a lossless PNG that any image decoder reads back.</summary>
        Full,
    }
}
