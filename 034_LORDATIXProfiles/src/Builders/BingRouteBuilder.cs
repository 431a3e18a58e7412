/*
 * Exposes a RouteBuilder over the Bing route service as an IRouteBuilder. Both overloads forward
 * their arguments unchanged and copy the builder's routes into a new collection. The caller gets
 * the same routes in the same order, including the empty result RouteBuilder returns after an
 * error.
 */
using System.Collections.ObjectModel;
using System.Threading.Tasks;
using LORDATIX.Profiles.BingMapsRest;

namespace LORDATIX.Profiles.Builders
{
    public class BingRouteBuilder : IRouteBuilder
    {
        private readonly RouteBuilder _routeBuilder;

        public BingRouteBuilder(BingRouteService routeService, IRouteExtender routeExtender)
        {
            _routeBuilder = new RouteBuilder(routeService, routeExtender);
        }

        public async Task<Collection<RouteResult>> CreateAsync(double startLatitude, double startLongitude, double stopLatitude, double stopLongitude)
        {
            var results = new Collection<RouteResult>();

            // Add all the routes
            foreach (RouteResult result in await _routeBuilder.CreateAsync(startLatitude, startLongitude, stopLatitude, stopLongitude))
            {
                results.Add(result);
            }

            return results;
        }

        public async Task<Collection<RouteResult>> CreateAsync(double[] latitudes, double[] longitudes, double startDistance, double totalDistance)
        {
            var results = new Collection<RouteResult>();

            // Add all the routes
            foreach (RouteResult result in await _routeBuilder.CreateAsync(latitudes, longitudes, startDistance, totalDistance))
            {
                results.Add(result);
            }

            return results;
        }
    }
}
