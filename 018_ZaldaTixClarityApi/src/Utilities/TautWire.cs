using System;
using System.Collections.Generic;

namespace ZaldaTix.Clarity.Api.Utilities
{
    /// <summary>
    /// The taut-wire (straightedge) depth of a profile span: a wire stretched over the span rests
    /// on its highest points (the upper convex hull), and the depth is the largest vertical gap
    /// between the wire and the profile.
    /// </summary>
    public static class TautWire
    {
        /// <summary>
        /// Returns the depth over the samples from first to last (inclusive) at the given spacing,
        /// skipping NaN samples; NaN when fewer than three valid samples remain.
        /// </summary>
        public static float MaxDepth(float[] values, int first, int last, double spacing)
        {
            var hull = new List<(double X, double Z)>();
            int valid = 0;
            for (int i = Math.Max(first, 0); i <= Math.Min(last, values.Length - 1); i++)
            {
                if (float.IsNaN(values[i]))
                    continue;

                valid++;
                (double X, double Z) point = (i * spacing, values[i]);
                // Drop hull points that lie on or below the line to the new point.
                while (hull.Count >= 2 && Cross(hull[^2], hull[^1], point) >= 0)
                    hull.RemoveAt(hull.Count - 1);
                hull.Add(point);
            }

            if (valid < 3)
                return float.NaN;

            double depth = 0;
            int segment = 0;
            for (int i = Math.Max(first, 0); i <= Math.Min(last, values.Length - 1); i++)
            {
                if (float.IsNaN(values[i]))
                    continue;

                double x = i * spacing;
                while (segment < hull.Count - 2 && hull[segment + 1].X <= x)
                    segment++;
                var (x0, z0) = hull[segment];
                var (x1, z1) = hull[segment + 1];
                double wire = z0 + (z1 - z0) * (x - x0) / (x1 - x0);
                depth = Math.Max(depth, wire - values[i]);
            }
            return (float)depth;
        }

        private static double Cross((double X, double Z) a, (double X, double Z) b, (double X, double Z) c) =>
            (b.X - a.X) * (c.Z - a.Z) - (b.Z - a.Z) * (c.X - a.X);
    }
}
