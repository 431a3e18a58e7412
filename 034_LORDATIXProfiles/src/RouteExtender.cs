/*
 * Computes one extra point beyond either end of a path given as parallel x and y lists, such as
 * the projected coordinates RouteBuilder passes. Each method takes the vector of the end segment,
 * multiplies it by the distance and adds it to the end point. A NaN point is returned when the
 * distance is not positive or either list has fewer than two entries.
 */
using System.Collections.Generic;
using LORDATIX.GeoFramework;

namespace LORDATIX.Profiles
{
    public class RouteExtender : IRouteExtender
    {
        public PointD ExtendStart(IReadOnlyList<double> x, IReadOnlyList<double> y, double distance)
        {
            PointD point;
            if (distance > 0.0)
            {
                if (x.Count > 1 && y.Count > 1)
                {
                    // get the direction scaled to the distance
                    Vector2d extend = new Vector2d(x[1] - x[0], y[1] - y[0]);
                    // The negative factor places the point back from the first point, opposite the
                    // direction toward the second.
                    extend *= -distance;

                    // get the endpoint extension
                    point = new PointD(x[0] + extend.X, y[0] + extend.Y);
                }
                else
                {
                    point = new PointD(double.NaN, double.NaN);
                }
            }
            else
            {
                point = new PointD(double.NaN, double.NaN);
            }

            return point;
        }

        public PointD ExtendStop(IReadOnlyList<double> x, IReadOnlyList<double> y, double distance)
        {
            PointD point;
            if (distance > 0.0)
            {
                if (x.Count > 1 && y.Count > 1)
                {
                    // Previous point
                    int index1 = x.Count - 2;

                    // Last point
                    int index2 = x.Count - 1;

                    // get the direction scaled to the distance
                    Vector2d extend = new Vector2d(x[index2] - x[index1], y[index2] - y[index1]);
                    // The positive factor moves the point forward past the last point.
                    extend *= distance;

                    // get the endpoint extension
                    point = new PointD(x[index2] + extend.X, y[index2] + extend.Y);
                }
                else
                {
                    point = new PointD(double.NaN, double.NaN);
                }
            }
            else
            {
                point = new PointD(double.NaN, double.NaN);
            }

            return point;
        }
    }
}
