/*
 * Computes a point a given distance beyond either end of a polyline by continuing the direction of
 * the first or last segment. When the distance is not positive, there are fewer than two points,
 * or that segment has zero length, it returns a point with NaN coordinates instead.
 */
using System.Collections.Generic;
using LORDATIX;
using LORDATIX.Geometry;

namespace ZaldaTix.Common.Maps.Route
{
    public class RouteExtender : IRouteExtender
    {
        public PointD ExtendStart(IReadOnlyList<double> x, IReadOnlyList<double> y, double distance)
        {
            PointD startPoint = new PointD(double.NaN, double.NaN);

            if (distance > 0 && x.Count > 1 && y.Count > 1)
            {
                Vector2d vector = new Vector2d(x[0] - x[1], y[0] - y[1]);
                double length = vector.Length();

                if (length != 0)
                {
                    // Scaling the segment vector by 1 + distance/length places the point distance
                    // past the end. For (0,0) then (10,0) with distance 5, the vector (-10,0)
                    // becomes (-15,0), giving a start of (-5,0).
                    vector *= 1 + distance / length;
                    startPoint = new PointD(x[1] + vector.X, y[1] + vector.Y);
                }
            }
            return startPoint;
        }

        public PointD ExtendStop(IReadOnlyList<double> x, IReadOnlyList<double> y, double distance)
        {
            PointD stopPoint = new PointD(double.NaN, double.NaN);

            if (distance > 0 && x.Count > 1 && y.Count > 1)
            {
                int nextToLast = x.Count - 2;
                int last = x.Count - 1;

                Vector2d vector = new Vector2d(x[last] - x[nextToLast], y[last] - y[nextToLast]);
                double length = vector.Length();

                if (length != 0)
                {
                    vector *= 1 + distance / length;
                    stopPoint = new PointD(x[nextToLast] + vector.X, y[nextToLast] + vector.Y);
                }
            }
            return stopPoint;
        }
    }
}
