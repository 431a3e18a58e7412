/*
 * Contract for building RouteResult collections, either between two locations or along a path of
 * paired coordinates.
 */
using System.Collections.ObjectModel;
using System.Threading.Tasks;

namespace LORDATIX.Profiles.Builders
{
    public interface IRouteBuilder
    {
        Task<Collection<RouteResult>> CreateAsync(double startLatitude, double startLongitude, double stopLatitude, double stopLongitude);

        /// <summary>
        /// Takes paired coordinate arrays along with a starting distance and a total distance.
        /// </summary>
        Task<Collection<RouteResult>> CreateAsync(double[] latitudes, double[] longitudes, double startDistance, double totalDistance);
    }
}
