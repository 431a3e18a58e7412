namespace ZaldaTix.Clarity.Api.IO
{
    /// <summary>
    /// Provides methods for creating instances of objects that read and write data compressed in accordance with pavement
    /// image software (PSI) specifications.
    /// </summary>
    public class CompressionFactory : ICompressionFactory
    {
        /// <inheritdoc/>
        public ICompressionReader CreateReader()
        {
            // Each call returns a new ZipCompression instance.
            return new ZipCompression();
        }
    }
}
