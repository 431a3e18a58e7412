using System;

namespace ZaldaTix.Clarity.Api.IO
{
    /// <summary>
    /// Serves raw 16-bit range samples from a byte array held in memory. It owns no unmanaged
    /// resources, so Dispose only sets a flag.
    /// </summary>
    public class BinaryRangeReader : IRangeReader, IDisposable
    {
        private readonly byte[] _data;
        private bool disposedValue;

        /// <summary>
        /// Initializes a new instance of the <see cref="BinaryRangeReader"/> class.
        /// </summary>
        /// <param name="data">An <see cref="Array"/> of unregistered range data.</param>
        public BinaryRangeReader(byte[] data)
        {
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
        /// Gets an <see cref="Array"/> containing the binary unregistered range data.
        /// </summary>
        /// <returns>An <see cref="Array"/> containing unregistered range data.</returns>
        public ushort[] GetUnregisteredValues()
        {
            ushort[] values;
            if (_data.Length > 0)
            {
                // Uses two bytes per sample in memory byte order; for example, 8 bytes yield 4
                // values.
                values = new ushort[_data.Length / 2];
                Buffer.BlockCopy(_data, 0, values, 0, _data.Length);
            }
            else
            {
                values = Array.Empty<ushort>();
            }

            return values;
        }

        public float[] GetRegisteredValues()
        {
            return Array.Empty<float>();
        }
    }
}
