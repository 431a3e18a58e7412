using System;

namespace ZaldaTix.Clarity.Api.IO
{
    /// <summary>
    /// A handle to manage the native memory associated with a CRG file.
    /// </summary>
    internal sealed class CrgFile : IDisposable
    {
        private bool disposedValue;
        private readonly string _file;
        private readonly int _dataSetId;
        private readonly int _contactPointId;
        private bool _isDataSetValid;
        private readonly double _uMin;
        private readonly double _uMax;
        private readonly double _vMin;
        private readonly double _vMax;

        // region PROPERTIES

        /// <summary>
        /// Gets the number of values in the U direction.
        /// </summary>
        public int UCount { get; }

        /// <summary>
        /// Gets the interval between consecutive U values.
        /// </summary>
        public double UIncrement { get; }

        /// <summary>
        /// Gets the number of values in the V direction.
        /// </summary>
        public int VCount { get; }

        /// <summary>
        /// Gets the interval between consecutive V values.
        /// </summary>
        public double VIncrement { get; }

        // endregion

        /// <summary>
        /// Initializes a new instance of the <see cref="CrgFile"/> class the specified file.
        /// </summary>
        /// <param name="file">The CRG file path.</param>
        public CrgFile(string file)
        {
            _file = file;

            // Any exception here is swallowed. The counts then stay zero, so GetZDataAsFloat
            // returns an empty array instead of throwing.
            try
            {
                _dataSetId = CrgApi.crgLoaderReadFile(_file);
                // A data-set id of 0 is treated as a failed load. -1 marks "no contact point", so
                // Dispose skips the delete.
                if (_dataSetId == 0)
                {
                    _contactPointId = -1;
                }
                else
                {
                    _isDataSetValid = true;
                    _contactPointId = CrgApi.crgContactPointCreate(_dataSetId);
                }

                if (_contactPointId != -1)
                {
                    // Both axes get border mode 0 before any evaluation.
                    CrgApi.crgContactPointOptionSetInt(_contactPointId, CrgApi.CrgOption.BorderModeU, 0);
                    CrgApi.crgContactPointOptionSetInt(_contactPointId, CrgApi.CrgOption.BorderModeV, 0);
                }
            }
            catch
            {
                // ignore
            }

            // The counts and increments are set only when the range and increment queries all
            // succeed. Otherwise UCount and VCount stay 0.
            if (_isDataSetValid && GetURange(out _uMin, out _uMax) && GetVRange(out _vMin, out _vMax) && GetIncrements(out double uIncrement, out double vIncrement))
            {
                // Both ends of the range are included, and the quotient is rounded to the nearest
                // whole number. Example: uMin 0, uMax 10 and increment 0.5 give 1 + 20 = 21 samples.
                UCount = (int)(1 + Math.Round((_uMax - _uMin) / uIncrement));
                UIncrement = uIncrement;
                VCount = (int)(1 + Math.Round((_vMax - _vMin) / vIncrement));
                VIncrement = vIncrement;
            }
        }

        /// <inheritdoc/>
        public void Dispose()
        {
            Dispose(disposing: true);
            GC.SuppressFinalize(this);
        }

        /// <summary>
        /// Releases unmanaged resources and optionally releases managed resources.
        /// </summary>
        /// <param name="disposing">
        /// <see langword="true"/> to release both managed and unmanaged resources;
        /// <see langword="false"/> to release only unmanaged resources.
        /// </param>
        public void Dispose(bool disposing)
        {
            // The flag makes repeated calls, and a finalizer run after an explicit Dispose, into
            // no-ops. The native handles are released whatever the value of disposing, since they
            // are not managed objects.
            if (!disposedValue)
            {
                try
                {
                    // The contact point was created from the data set, so it is deleted first.
                    // Each release has its own try so that one failure does not skip the other.
                    if (_contactPointId != -1)
                    {
                        CrgApi.crgContactPointDelete(_contactPointId);
                    }
                }
                catch
                {
                    // ignore
                }

                try
                {
                    if (_isDataSetValid)
                    {
                        int status = CrgApi.crgDataSetRelease(_dataSetId);
                        // A status of 0 is treated as a successful release.
                        _isDataSetValid = (status == 0);
                    }
                }
                catch
                {
                    // ignore
                }

                disposedValue = true;
            }
        }

        /// <summary>
        /// Finalizes an instance of the <see cref="CrgFile"/> class by calling
        /// <see cref="Dispose(bool)"/> with <see langword="false"/> to ensure that
        /// unmanaged resources are cleaned up when the object is not disposed.
        /// </summary>
        ~CrgFile()
        {
            // Frees the native handles if Dispose was never called.
            Dispose(disposing: false);
        }

        /// <summary>
        /// Gets an array of float32 values representing the XZ data.
        /// </summary>
        /// <returns>An array containing sample distance measurements.</returns>
        public float[] GetZDataAsFloat()
        {
            // Values are laid out U-major: index = i * VCount + j. Example: with VCount 3, i = 1
            // and j = 2 land at index 5.
            float[] zValues;
            if (UCount > 0 && VCount > 0)
            {
                var index = 0;
                zValues = new float[UCount * VCount];
                for (var i = 0; i < UCount; i++)
                {
                    double u = _uMin + (UIncrement * i);
                    for (var j = 0; j < VCount; j++)
                    {
                        double v = _vMin + (VIncrement * j);

                        double value;
                        int available = CrgApi.crgEvaluv2z(_contactPointId, u, v, out value);
                        // Only a return of 1 counts as a sample. Any other result stores NaN so
                        // the grid keeps its shape.
                        if (available == 1)
                        {
                            zValues[index] = (float)value;
                        }
                        else
                        {
                            zValues[index] = float.NaN;
                        }

                        index++;
                    }
                }
            }
            else
            {
                zValues = Array.Empty<float>();
            }

            return zValues;
        }

        /// <summary>
        /// Retrieves the CRG data collection spatial increments.
        /// </summary>
        /// <param name="uIncr">Upon return, represents the increment between consecutive U values.</param>
        /// <param name="vIncr">Upon return, represents the increment between consecutive V values.</param>
        /// <returns><see langword="true"/> if successful; <see langword="false"/> otherwise.</returns>
        private bool GetIncrements(out double uIncr, out double vIncr)
        {
            // status starts at 0, so an invalid data set or an exception yields false with NaN
            // outputs. Only status 1 counts as success.
            int status = 0;
            double u = double.NaN;
            double v = double.NaN;

            if (_isDataSetValid)
            {
                try
                {
                    status = CrgApi.crgDataSetGetIncrements(_dataSetId, out u, out v);
                }
                catch
                {
                    // do nothing
                }
            }

            if (status == 1)
            {
                uIncr = u;
                vIncr = v;
            }
            else
            {
                uIncr = double.NaN;
                vIncr = double.NaN;
            }

            return (status == 1);
        }

        /// <summary>
        /// Retrieves the CRG data collection U range.
        /// </summary>
        /// <param name="min">Upon return, represents the minimum value in the U range.</param>
        /// <param name="max">Upon return, represents the maximum value in the U range.</param>
        /// <returns><see langword="true"/> if successful; <see langword="false"/> otherwise.</returns>
        private bool GetURange(out double min, out double max)
        {
            // Follows the same rule as GetIncrements: only status 1 succeeds, and otherwise both
            // bounds are NaN.
            int status = 0;
            double minValue = double.NaN;
            double maxValue = double.NaN;

            if (_isDataSetValid)
            {
                try
                {
                    status = CrgApi.crgDataSetGetURange(_dataSetId, out minValue, out maxValue);
                }
                catch
                {
                    // do nothing
                }
            }

            if (status == 1)
            {
                min = minValue;
                max = maxValue;
            }
            else
            {
                min = double.NaN;
                max = double.NaN;
            }

            return (status == 1);
        }

        /// <summary>
        /// Retrieves the CRG data collection V range.
        /// </summary>
        /// <param name="min">Upon return, represents the minimum value in the V range.</param>
        /// <param name="max">Upon return, represents the maximum value in the V range.</param>
        /// <returns><see langword="true"/> if successful; <see langword="false"/> otherwise.</returns>
        private bool GetVRange(out double min, out double max)
        {
            // Follows the same rule as GetURange, applied to the V axis.
            int status = 0;
            double minValue = double.NaN;
            double maxValue = double.NaN;

            if (_isDataSetValid)
            {
                try
                {
                    status = CrgApi.crgDataSetGetVRange(_dataSetId, out minValue, out maxValue);
                }
                catch
                {
                    // do nothing
                }
            }

            if (status == 1)
            {
                min = minValue;
                max = maxValue;
            }
            else
            {
                min = double.NaN;
                max = double.NaN;
            }

            return (status == 1);
        }
    }
}
