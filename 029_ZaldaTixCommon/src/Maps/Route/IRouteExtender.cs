using System.Collections.Generic;
using LORDATIX;

namespace ZaldaTix.Common.Maps.Route
{
    /// <summary>
    /// Provides methods for extending geographic routes.
    /// </summary>
    /// <remarks>Implementations of this interface extend the start or end of a route defined by x and y coordinates by a specified
    /// distance.</remarks>
    public interface IRouteExtender
    {
        /// <summary>
        /// Extends a route by a specified distance along the first segment.
        /// </summary>
        /// <param name="x">A read-only list containing the x-coordinates of the route's points. Must contain at least two values to define the first
        /// segment.</param>
        /// <param name="y">A read-only list containing the y-coordinates of the route's points. Must contain at least two values to define the first
        /// segment.</param>
        /// <param name="distance">The distance (in the same units as the coordinates) by which to extend the start of the route.</param>
        /// <returns>A <see cref="PointD"/> representing the extended start of the route.</returns>
        PointD ExtendStart(IReadOnlyList<double> x, IReadOnlyList<double> y, double distance);

        /// <summary>
        /// Extends a route by a specified distance along the last segment.
        /// </summary>
        /// <param name="x">A read-only list containing the x-coordinates of the route's points. Must contain at least two values to define the last
        /// segment.</param>
        /// <param name="y">A read-only list containing the y-coordinates of the route's points. Must contain at least two values to define the last
        /// segment.</param>
        /// <param name="distance">The distance (in the same units as the coordinates) by which to extend the end of the route.</param>
        /// <returns>A <see cref="PointD"/> representing the extended end of the route.</returns>
        PointD ExtendStop(IReadOnlyList<double> x, IReadOnlyList<double> y, double distance);
    }
}
