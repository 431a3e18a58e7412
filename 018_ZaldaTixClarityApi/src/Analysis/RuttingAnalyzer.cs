using System;
using ZaldaTix.Clarity.Api.Utilities;

namespace ZaldaTix.Clarity.Api.Analysis
{
    /// <summary>
    /// Rut depths of a transverse profile by the taut-wire method. The lane lies between the
    /// inside and outside edges, and its middle parts the two wheel paths: the inner rut is the
    /// wire depth from the inside edge to the middle, the outer rut from the middle to the outside
    /// edge, and the center rut over the whole lane. A span that leaves the row gives NaN.
    /// </summary>
    public class RuttingAnalyzer : IRuttingAnalyzer
    {
        private readonly double _spacing;

        /// <param name="rowResolution">The spacing of a row's samples, in millimetres.</param>
        public RuttingAnalyzer(float rowResolution)
        {
            _spacing = rowResolution / 1000.0;
        }

        public double InnerEdgeDistance { get; set; }

        public double OuterEdgeDistance { get; set; }

        public RuttingResult CalculateRutDepth(float[] row)
        {
            double inside = Math.Min(InnerEdgeDistance, OuterEdgeDistance);
            double outside = Math.Max(InnerEdgeDistance, OuterEdgeDistance);
            double middle = (inside + outside) / 2;
            return new RuttingResult(
                Depth(row, inside, middle),
                Depth(row, middle, outside),
                Depth(row, inside, outside));
        }

        private float Depth(float[] row, double from, double to)
        {
            if (_spacing <= 0 || from < 0 || to > (row.Length - 1) * _spacing)
                return float.NaN;

            // A small tolerance keeps an edge that falls on a sample from losing it to rounding.
            int first = (int)Math.Ceiling(from / _spacing - 1e-6);
            int last = (int)Math.Floor(to / _spacing + 1e-6);
            return TautWire.MaxDepth(row, first, last, _spacing);
        }
    }
}
