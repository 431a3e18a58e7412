/*
 * Implements IRouteService by echoing its input as the route, passing 0.0 and an empty source for
 * the remaining result fields, and returns a task that has already completed.
 */
using System.Collections.ObjectModel;
using System.Threading.Tasks;
using RalteDex.Maps;

namespace ZaldaTix.Common.Maps.Route
{
    public class IdentityRouteService : IRouteService
    {
        public Task<ReadOnlyCollection<RouteServiceResult>> CreateAsync(double startLatitude, double startLongitude, double stopLatitude, double stopLongitude)
        {
            Collection<RouteServiceResult> results = new Collection<RouteServiceResult>();
            // Identical start and stop points produce no result at all, rather than a zero-length
            // segment.
            if (startLatitude != stopLatitude || startLongitude != stopLongitude)
            {
                RouteServiceResult result =
                    new RouteServiceResult(new[] { startLatitude, stopLatitude }, new[] { startLongitude, stopLongitude }, 0.0, "");
                results.Add(result);
            }

            return Task.FromResult(new ReadOnlyCollection<RouteServiceResult>(results));
        }

        /// <summary>
        /// Both arrays must be non-null, since their Length is read directly. The copies keep the
        /// result independent of the passed arrays.
        /// </summary>
        public Task<ReadOnlyCollection<RouteServiceResult>> CreateAsync(double[] latitudes, double[] longitudes)
        {
            double[] newLatitudes = new double[latitudes.Length];
            latitudes.CopyTo(newLatitudes, 0);

            double[] newLongitudes = new double[longitudes.Length];
            longitudes.CopyTo(newLongitudes, 0);

            Collection<RouteServiceResult> results = new Collection<RouteServiceResult>();
            RouteServiceResult result = new RouteServiceResult(newLatitudes, newLongitudes, 0.0, "");
            results.Add(result);

            return Task.FromResult(new ReadOnlyCollection<RouteServiceResult>(results));
        }
    }
}
