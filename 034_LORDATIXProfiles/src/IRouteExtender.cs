/*
 * Contract for computing a point that extends a polyline, given as x and y lists, past its start
 * or stop.
 */
using System.Collections.Generic;

namespace LORDATIX.Profiles
{
    public interface IRouteExtender
    {
        PointD ExtendStart(IReadOnlyList<double> x, IReadOnlyList<double> y, double distance);
        PointD ExtendStop(IReadOnlyList<double> x, IReadOnlyList<double> y, double distance);
    }
}
