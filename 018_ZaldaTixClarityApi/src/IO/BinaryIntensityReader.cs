using System;
using System.IO;

namespace ZaldaTix.Clarity.Api.IO
{
    /// <summary>
    /// Serves intensity bytes held in memory. It owns no unmanaged resources, so Dispose only sets
    /// a flag.
    /// </summary>
    public class BinaryIntensityReader : IIntensityReader, IDisposable
    {
        private bool disposedValue;
        private readonly byte[] _data;

        /// <summary>
        /// Initializes a new instance of the <see cref="BinaryIntensityReader"/> class with the specified binary data.
        /// </summary>
        /// <param name="data">A binary <see cref="Array"/> containing intensity data.</param>
        public BinaryIntensityReader(byte[] data)
        {
            // The array is kept by reference, so later changes made by the caller show through
            // CopyIntensityTo.
            _data = data;
        }

        protected virtual void Dispose(bool disposing)
        {
            if (!disposedValue)
            {

                disposedValue = true;
            }
        }

        public void Dispose()
        {
            Dispose(disposing: true);
            GC.SuppressFinalize(this);
        }

        /// <summary>
        /// Gets an <see cref="Array"/> containing the binary intensity data.
        /// </summary>
        /// <returns>An <see cref="Array"/> containing the intensity values.</returns>
        public byte[] GetIntensityValues()
        {
            byte[] values;
            if (_data.Length > 0)
            {
                // Returns a fresh copy so callers cannot alter the stored data.
                values = new byte[_data.Length];
                Array.Copy(_data, values, values.Length);
            }
            else
            {
                values = Array.Empty<byte>();
            }

            return values;
        }

        /// <summary>
        /// Copies binary intensity data to the specified <see cref="Stream"/>.
        /// </summary>
        /// <param name="stream">The <see cref="Stream"/> to which to write the uncompressed data.</param>
        public void CopyIntensityTo(Stream stream)
        {
            // Writes at the stream's current position and leaves the stream positioned after the
            // data.
            stream.Write(new ReadOnlySpan<byte>(_data));
        }
    }
}
