/*
 * Builds routes without any external service by returning the given points themselves as a single
 * route with an empty source. The endpoint overloads produce a two-point straight route. The
 * distance overload ignores startDistance and totalDistance, so no extending or trimming is done.
 * The array overloads copy their inputs, so later changes to the passed arrays do not alter the
 * route.
 */
using System.Collections.ObjectModel;
using System.Threading.Tasks;

namespace ZaldaTix.Common.Maps.Route
{
    public class IdentityRouteBuilder : IRouteBuilder
    {
        /// <summary>
        /// Equal start and stop points still yield one two-point route.
        /// </summary>
        public Task<Collection<RouteResult>> CreateAsync(double startLatitude, double startLongitude, double stopLatitude, double stopLongitude)
        {
            Collection<RouteResult> results = new Collection<RouteResult>();
            double[] latitudes = new[] { startLatitude, stopLatitude };
            double[] longitudes = new[] { startLongitude, stopLongitude };
            RouteResult result = new RouteResult(latitudes, longitudes, "");
            results.Add(result);
            return Task.FromResult(results);
        }

        public Task<Collection<RouteResult>> CreateAsync(double startLatitude, double startLongitude, double stopLatitude, double stopLongitude, double startDistance, double totalDistance)
        {
            return CreateAsync(startLatitude, startLongitude, stopLatitude, stopLongitude);
        }

        /// <summary>
        /// If either array is null the collection is empty. Arrays of different lengths are copied
        /// as they are, with no length check.
        /// </summary>
        public Collection<RouteResult> Create(double[] latitudes, double[] longitudes)
        {
            Collection<RouteResult> results = new Collection<RouteResult>();
            if (latitudes != null && longitudes != null)
            {
                double[] newLongitudes = new double[longitudes.Length];
                System.Array.Copy(longitudes, newLongitudes, newLongitudes.Length);

                double[] newLatitudes = new double[latitudes.Length];
                System.Array.Copy(latitudes, newLatitudes, newLatitudes.Length);

                RouteResult result = new RouteResult(newLatitudes, newLongitudes, "");
                results.Add(result);
            }

            return results;
        }

        /// <summary>
        /// Same as Create, but wrapped in a completed task; the distance arguments are not used.
        /// </summary>
        public Task<Collection<RouteResult>> CreateAsync(double[] latitudes, double[] longitudes, double startDistance, double totalDistance)
        {
            Collection<RouteResult> results = new Collection<RouteResult>();
            if (latitudes != null && longitudes != null)
            {
                double[] newLongitudes = new double[longitudes.Length];
                System.Array.Copy(longitudes, newLongitudes, newLongitudes.Length);

                double[] newLatitudes = new double[latitudes.Length];
                System.Array.Copy(latitudes, newLatitudes, newLatitudes.Length);

                RouteResult result = new RouteResult(newLatitudes, newLongitudes, "");
                results.Add(result);
            }
            return Task.FromResult(results);
        }
    }
}
