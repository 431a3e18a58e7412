using System;
using System.Globalization;
using System.IO;

namespace ZaldaTix.Clarity.Api.IO
{
    /// <summary>
    /// Takes the profile out of the grid and hands it to <see cref="Write"/>: positions in metres
    /// from the first sample, elevations in metres (NaN where invalid), and a name that says where
    /// the profile lies.
    /// </summary>
    public abstract class ProfileWriter : IProfileWriter
    {
        protected ProfileWriter(string path)
        {
            FilePath = path;
        }

        protected string FilePath { get; }

        public bool WriteLongitudinal(PavementImageInfo info, ImageData<float> data, int index)
        {
            if (index < 0 || index >= data.RowWidth)
                return false;

            float offset = data.GetRowPositions()[index];
            return TryWrite(info, data.GetColumnPositions(), data.GetColumnValues(index), string.Create(CultureInfo.InvariantCulture, $"Longitudinal at {offset:0.###} m"));
        }

        public bool WriteTransverse(PavementImageInfo info, ImageData<float> data, int index)
        {
            if (index < 0 || index >= data.ColumnLength)
                return false;

            float distance = data.GetColumnPositions()[index];
            return TryWrite(info, data.GetRowPositions(), data.GetRowValues(index), string.Create(CultureInfo.InvariantCulture, $"Transverse at {distance:0.###} m"));
        }

        protected abstract void Write(Stream stream, PavementImageInfo info, float[] positions, float[] elevations, string name);

        private bool TryWrite(PavementImageInfo info, float[] positions, float[] elevations, string name)
        {
            try
            {
                using var stream = new FileStream(FilePath, FileMode.Create, FileAccess.Write);
                Write(stream, info, positions, elevations, name);
                return true;
            }
            catch (IOException)
            {
                return false;
            }
            catch (UnauthorizedAccessException)
            {
                return false;
            }
        }

        public void Dispose()
        {
            // Each write opens and closes its own file.
            GC.SuppressFinalize(this);
        }
    }
}
