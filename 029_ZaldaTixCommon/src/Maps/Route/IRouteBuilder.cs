using System.Collections.ObjectModel;
using System.Threading.Tasks;

namespace ZaldaTix.Common.Maps.Route
{
    /// <summary>
    /// Defines methods for building routes along road segments from a mapping service.
    /// </summary>
    public interface IRouteBuilder
    {
        /// <summary>
        /// Asynchronously builds a route between the specified start and stop coordinates.
        /// </summary>
        /// <param name="startLatitude">The latitude of the starting point of the route.</param>
        /// <param name="startLongitude">The longitude of the starting point of the route.</param>
        /// <param name="stopLatitude">The latitude of the ending point of the route.</param>
        /// <param name="stopLongitude">The longitude of the ending point of the route.</param>
        Task<Collection<RouteResult>> CreateAsync(double startLatitude, double startLongitude, double stopLatitude, double stopLongitude);

        /// <summary>
        /// Asynchronously builds a route between the specified start and stop coordinates, with distance parameters.
        /// </summary>
        /// <param name="startLatitude">The latitude of the starting point of the route.</param>
        /// <param name="startLongitude">The longitude of the starting point of the route.</param>
        /// <param name="stopLatitude">The latitude of the ending point of the route.</param>
        /// <param name="stopLongitude">The longitude of the ending point of the route.</param>
        /// <param name="startDistance">The start distance of the route.</param>
        /// <param name="totalDistance">The total distance to include in the route.</param>
        Task<Collection<RouteResult>> CreateAsync(double startLatitude, double startLongitude, double stopLatitude, double stopLongitude, double startDistance, double totalDistance);

        /// <summary>
        /// Asynchronously builds a route through the specified coordinates, with distance parameters.
        /// </summary>
        Task<Collection<RouteResult>> CreateAsync(double[] latitudes, double[] longitudes, double startDistance, double totalDistance);
    }
}
