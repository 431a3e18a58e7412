/*
 * Collects routes from two sources for the same request: one RouteBuilder over the Bing route
 * service and one over the snap-to-road service. Both builders share the same route extender.
 * Route-service results are added first and snap results after them, with the two calls awaited
 * one after the other. Because each RouteBuilder swallows its own exceptions, a failure in one
 * source leaves only the other source's routes, and a failure in both gives an empty collection.
 */
using System.Collections.ObjectModel;
using System.Threading.Tasks;
using LORDATIX.Profiles.BingMapsRest;

namespace LORDATIX.Profiles.Builders
{
    public class BingAllRoutesBuilder : IRouteBuilder
    {
        private readonly RouteBuilder _routeBuilder;
        private readonly RouteBuilder _snapBuilder;

        public BingAllRoutesBuilder(BingRouteService routeService, BingSnapToRoadService snapService, IRouteExtender routeExtender)
        {
            _routeBuilder = new RouteBuilder(routeService, routeExtender);
            _snapBuilder = new RouteBuilder(snapService, routeExtender);
        }

        public async Task<Collection<RouteResult>> CreateAsync(double startLatitude, double startLongitude, double stopLatitude, double stopLongitude)
        {
            Collection<RouteResult> results = new Collection<RouteResult>();

            foreach (RouteResult result in await _routeBuilder.CreateAsync(startLatitude, startLongitude, stopLatitude, stopLongitude))
            {
                results.Add(result);
            }
            foreach (RouteResult result in await _snapBuilder.CreateAsync(startLatitude, startLongitude, stopLatitude, stopLongitude))
            {
                results.Add(result);
            }

            return results;
        }

        /// <summary>
        /// Same order as the two-point overload. startDistance and totalDistance go to both
        /// builders, so each of their routes may be extended.
        /// </summary>
        public async Task<Collection<RouteResult>> CreateAsync(double[] latitudes, double[] longitudes, double startDistance, double totalDistance)
        {
            var results = new Collection<RouteResult>();

            // Add all the routes
            foreach (RouteResult result in await _routeBuilder.CreateAsync(latitudes, longitudes, startDistance, totalDistance))
            {
                results.Add(result);
            }
            foreach (RouteResult result in await _snapBuilder.CreateAsync(latitudes, longitudes, startDistance, totalDistance))
            {
                results.Add(result);
            }

            return results;
        }
    }
}
