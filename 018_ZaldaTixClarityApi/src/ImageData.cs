using System;

namespace ZaldaTix.Clarity.Api
{
    /// <summary>
    /// A scan grid stored row by row: value (row, column) sits at row * RowWidth + column.
    /// Resolutions are in millimetres; positions are returned in metres, the unit of the range
    /// values, so a profile's positions and elevations share one unit.
    /// </summary>
    public class ImageData<T> : IImageData where T : struct
    {
        private readonly T[] _values;

        public ImageData(T[] values, int rowWidth, int columnLength, float rowResolution, float columnResolution)
        {
            _values = values;
            RowWidth = rowWidth;
            ColumnLength = columnLength;
            RowResolution = rowResolution;
            ColumnResolution = columnResolution;
        }

        /// <summary>An empty grid, for a scan that has no data of this kind.</summary>
        public static ImageData<T> Empty { get; } = new ImageData<T>(Array.Empty<T>(), 0, 0, 0, 0);

        public float RowResolution { get; }
        public float ColumnResolution { get; }
        public int RowWidth { get; }
        public int ColumnLength { get; }

        /// <summary>The number of values in the grid.</summary>
        public int DataLength => _values.Length;

        /// <summary>The stored values, row by row (not a copy).</summary>
        public T[] GetValues() => _values;

        /// <summary>A fresh copy of one row, the transverse profile at that row index.</summary>
        public T[] GetRowValues(int row)
        {
            var values = new T[RowWidth];
            Array.Copy(_values, (long)row * RowWidth, values, 0, RowWidth);
            return values;
        }

        /// <summary>A fresh copy of one column, the longitudinal profile at that column index.</summary>
        public T[] GetColumnValues(int column)
        {
            if (column < 0 || column >= RowWidth)
                throw new ArgumentOutOfRangeException(nameof(column));

            var values = new T[ColumnLength];
            for (int i = 0; i < ColumnLength; i++)
                values[i] = _values[(long)i * RowWidth + column];
            return values;
        }

        /// <summary>The positions of a row's samples across the road, in metres from its first sample.</summary>
        public float[] GetRowPositions() => GetPositions(RowWidth, RowResolution);

        /// <summary>The positions of a column's samples along the road, in metres from the first row.</summary>
        public float[] GetColumnPositions() => GetPositions(ColumnLength, ColumnResolution);

        private static float[] GetPositions(int count, float resolution)
        {
            var positions = new float[count];
            for (int i = 0; i < count; i++)
                positions[i] = i * resolution / 1000f;
            return positions;
        }
    }
}
