namespace Analysis.Interpolation
{
    /// <summary>
    /// Straight-line interpolation.
    /// </summary>
    public static class Linear
    {
        /// <summary>
        /// The y on the line through (x1, y1) and (x2, y2) at x; x may lie outside the two.
        /// </summary>
        public static double InterpolateBetween(double x1, double y1, double x2, double y2, double x)
        {
            return y1 + (y2 - y1) * (x - x1) / (x2 - x1);
        }
    }
}
