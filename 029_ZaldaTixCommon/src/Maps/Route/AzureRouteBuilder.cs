/*
 * Combines two route sources behind IRouteBuilder, each wrapped in its own RouteBuilder. Every
 * request goes first to a snap-to-roads service and then to a routing service, and the routes from
 * both come back in one collection, snapped routes first. The two builders share one route
 * extender, so fitted routes from either source are extended the same way. The two calls run one
 * after the other, not in parallel.
 */
using System.Collections.ObjectModel;
using System.Threading.Tasks;
using RalteDex.Maps;
using RalteDex.Maps.Azure.Route;

namespace ZaldaTix.Common.Maps.Route
{
    public class AzureRouteBuilder : IRouteBuilder
    {
        private readonly RouteBuilder _routeBuilder;
        private readonly RouteBuilder _snapToRoadsBuilder;

        /// <summary>
        /// Both services are handed to RouteBuilder, so each must satisfy IRouteService.
        /// </summary>
        public AzureRouteBuilder(AzureRouteService routeService, SnapToRoadsService snapToRoadsService, IRouteExtender routeExtender)
        {
            _routeBuilder = new RouteBuilder(routeService, routeExtender);
            _snapToRoadsBuilder = new RouteBuilder(snapToRoadsService, routeExtender);
        }

        /// <summary>
        /// RouteBuilder swallows its own exceptions, so a failing service contributes no routes
        /// instead of failing the whole request.
        /// </summary>
        public async Task<Collection<RouteResult>> CreateAsync(double startLatitude, double startLongitude, double stopLatitude,
            double stopLongitude)
        {
            Collection<RouteResult> results = new Collection<RouteResult>();
            Collection<RouteResult> snapResults = await _snapToRoadsBuilder.CreateAsync(startLatitude, startLongitude, stopLatitude, stopLongitude);
            foreach (RouteResult result in snapResults)
            {
                results.Add(result);
            }

            Collection<RouteResult> routeResults = await _routeBuilder.CreateAsync(startLatitude, startLongitude, stopLatitude, stopLongitude);
            foreach (RouteResult result in routeResults)
            {
                results.Add(result);
            }

            return results;
        }

        /// <summary>
        /// The distances are passed straight through, so every returned route has already been
        /// fitted to the profile span by RouteBuilder.
        /// </summary>
        public async Task<Collection<RouteResult>> CreateAsync(double startLatitude, double startLongitude, double stopLatitude, 
            double stopLongitude, double startDistance, double totalDistance)
        {
            Collection<RouteResult> results = new Collection<RouteResult>();
            Collection<RouteResult> snapResults = await _snapToRoadsBuilder.CreateAsync(startLatitude, startLongitude, stopLatitude, stopLongitude, startDistance, totalDistance);
            foreach (RouteResult result in snapResults)
            {
                results.Add(result);
            }

            Collection<RouteResult> routeResults =
                await _routeBuilder.CreateAsync(startLatitude, startLongitude, stopLatitude, stopLongitude, startDistance, totalDistance);
            foreach (RouteResult result in routeResults)
            {
                results.Add(result);
            }

            return results;
        }

        /// <summary>
        /// Takes a full point list instead of two endpoints; snapped routes again come before
        /// routed ones.
        /// </summary>
        public async Task<Collection<RouteResult>> CreateAsync(double[] latitudes, double[] longitudes, double startDistance, double totalDistance)
        {
            Collection<RouteResult> results = new Collection<RouteResult>();
            Collection<RouteResult> snapResults = await _snapToRoadsBuilder.CreateAsync(latitudes, longitudes, startDistance, totalDistance);
            foreach (RouteResult result in snapResults)
            {
                results.Add(result);
            }

            Collection<RouteResult> routeResults =
                await _routeBuilder.CreateAsync(latitudes, longitudes, startDistance, totalDistance);
            foreach (RouteResult result in routeResults)
            {
                results.Add(result);
            }

            return results;
        }
    }
}
