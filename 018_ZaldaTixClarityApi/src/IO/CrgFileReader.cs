/*
 * Wraps an OpenCRG file, either from disk or from a byte array written to a temporary file. It
 * exposes the file's raw bytes as range data, its Z values scaled by 1000 as registered values,
 * and header dimensions with parsed GPS coordinates as image info. A CrgFile built at construction
 * supplies counts, increments and Z data, while a separate shared read stream serves the byte
 * copies. Intensity, metadata and unregistered values come back empty. Dispose releases both
 * objects and deletes any temporary file.
 */
using System;
using System.Collections.ObjectModel;
using System.IO;
using System.Threading.Tasks;

namespace ZaldaTix.Clarity.Api.IO
{
    /// <summary>Reads a pavement image in the OpenCRG format.</summary>
    public class CrgFileReader : IFileReader, IDisposable, IRangeReader
    {
        private readonly string _filePath;
        private readonly Stream _baseStream;
        private readonly CrgFile _crgFile;

        /// <summary>Opens and parses a CRG file.</summary>
        /// <param name="path">The path of an existing CRG file.</param>
        public CrgFileReader(string path)
        {
            _filePath = path;
            _crgFile = new CrgFile(_filePath);
            // CreateReadStream never throws, so construction still succeeds when the file cannot
            // be opened for reading; the range methods then see an empty stream.
            _baseStream = CreateReadStream();
        }
        
        /// <summary>Opens and parses the data of a CRG file.</summary>
        /// <param name="data">A binary representation of a CRG file.</param>
        public CrgFileReader(byte[] data)
        {
            // The bytes go to a temporary file so the same path-based parsing as the other
            // constructor can be used; _isTempFile marks the file for deletion in Dispose.
            _filePath = Path.GetTempFileName();
            _isTempFile = true;
            File.WriteAllBytes(_filePath, data);
            _crgFile = new CrgFile(_filePath);
            _baseStream = CreateReadStream();
        }

        #region IDisposable Support

        protected virtual void Dispose(bool disposing)
        {
            if (!disposedValue)
            {
                if (disposing)
                {
                    _crgFile?.Dispose();
                    _baseStream?.Dispose();

                    // Deletion errors are swallowed so Dispose never throws for this step; the
                    // temporary file then stays on disk.
                    if (_isTempFile)
                    {
                        try
                        {
                            File.Delete(_filePath);
                        }
                        catch
                        {
                            // ignore.
                        }
                    }
                }

                // Setting the flag turns repeated Dispose calls into no-ops.
                disposedValue = true;
            }
        }

        /// <inheritdoc />
        public void Dispose()
        {
            Dispose(true);
            GC.SuppressFinalize(this);
        }

        #endregion

        private Stream CreateReadStream()
        {
            var stream = default(Stream);

            try
            {
                stream = new FileStream(_filePath, FileMode.Open, FileAccess.Read);
            }
            catch
            {
                // ignore.
            }
            
            if (stream == null)
            {
                // Stream.Null has length zero and reads nothing, so GetRange returns an empty
                // array and the copy methods write nothing.
                stream = Stream.Null;
            }

            return stream;
        }

        /// <inheritdoc />
        public void CopyIntensityTo(Stream stream)
        {
            // No additional format.
        }

        /// <inheritdoc />
        public Task CopyIntensityToAsync(Stream stream)
        {
            // No additional format.
            return Task.CompletedTask;
        }

        /// <inheritdoc />
        public void CopyRangeTo(Stream stream)
        {
            // The stream is shared by every copy and read method, and a previous copy leaves it at
            // the end; without this reset a second copy would write nothing.
            _baseStream.Position = 0;
            _baseStream.CopyTo(stream);
        }

        /// <inheritdoc />
        public Task CopyRangeToAsync(Stream stream)
        {
            _baseStream.Position = 0;
            return _baseStream.CopyToAsync(stream);
        }

        /// <inheritdoc />
        public byte[] GetIntensity()
        {
            // No additional format.
            return Array.Empty<byte>();
        }

        /// <inheritdoc />
        public Collection<Metadata> GetMetadata()
        {
            // No additional format.
            return new();
        }

        /// <inheritdoc />
        public byte[] GetRange()
        {
            // The buffer is sized to the whole stream, so an unopened file gives an empty array.
            var result = new byte[_baseStream.Length];

            _baseStream.Position = 0;
            _ = _baseStream.Read(result, 0, result.Length);
            return result;
        }

        /// <summary>Extracts the key metadata in the CRG file.</summary>
        public PavementImageInfo ReadInfo()
        {
            var info = new PavementImageInfo();

            // Only a file opened by path reports a name; the generated temporary name is not
            // reported.
            if (_isTempFile == false)
            {
                // Only set the name if we're in a real file (not in a tempfile).
                info.FileName = Path.GetFileName(_filePath);
            }

            info.ImportTimestamp = DateTimeOffset.Now;
            info.RangeHeaders.Codec3d = Codec3d.OpenCrgUncompressed; // No compression in this format
            info.RangeHeaders.Length3d = (uint)_crgFile.UCount;
            info.RangeHeaders.Width3d = (uint)_crgFile.VCount;
            info.RangeHeaders.PixelStorage3d = PixelStorage3d.Row;
            // Increments are multiplied by 1000 to give millimetres, e.g. an increment of 0.005
            // gives a resolution of 5.
            info.RangeHeaders.LongitudinalResolution3d = (float)(_crgFile.UIncrement * 1000); // mm
            info.RangeHeaders.TransverseResolution3d = (float)(_crgFile.VIncrement * 1000); // mm
            info.RangeHeaders.InvalidPixelValue3d = 65535;

            // Coordinates are parsed through a fresh stream, leaving the shared stream's position
            // untouched. A failed parse leaves _isParsed false, so the next call tries again, and
            // the coordinates stay NaN.
            if (!_isParsed)
            {
                try
                {
                    using var stream = CreateReadStream();
                    using var crgParser = new CrgParser(stream);
                    crgParser.Parse();
                    _isParsed = true;
                    _latitude = crgParser.Latitude;
                    _longitude = crgParser.Longitude;
                }
                catch
                {
                    //Ignore.
                }
            }

            info.GpsLatitude = _latitude;
            info.GpsLongitude = _longitude;
            return info;
        }

        /// <inheritdoc />
        public ushort[] GetUnregisteredValues()
        {
            // No additional format.
            return Array.Empty<ushort>();
        }

        /// <inheritdoc />
        public float[] GetRegisteredValues()
        {
            var z = _crgFile.GetZDataAsFloat();

            for (int i = 0; i < z.Length; i++)
            {
                // Each height is scaled by 1000 to match the millimetre resolutions, e.g. 0.0123
                // becomes 12.3.
                z[i] *= 1000;
            }

            return z;
        }

        private bool disposedValue;
        private readonly bool _isTempFile;
        private bool _isParsed;
        /// <summary>
        /// NaN stands for coordinates that have not been parsed successfully.
        /// </summary>
        private double _latitude = double.NaN;
        private double _longitude = double.NaN;
    }
}
