/*
 * Route builder that calls no service. The two-point overload returns one route made of just the
 * start and stop coordinates, and the array overload returns one route holding copies of the given
 * arrays. Distances are ignored, so no extension happens, and both results come back as already
 * completed tasks.
 */
using System.Collections.ObjectModel;
using System.Threading.Tasks;

namespace LORDATIX.Profiles.Builders
{
    /*****************  This class is for testing **********************/

    public class IdentityRouteBuilder : IRouteBuilder
    {
        public Task<Collection<RouteResult>> CreateAsync(double startLatitude, double startLongitude, double stopLatitude, double stopLongitude)
        {
            var ret = new Collection<RouteResult>();
            double[] longitudes = new double[] { startLongitude, stopLongitude };
            double[] latitudes = new double[] { startLatitude, stopLatitude };
            var retRoute = new RouteResult(latitudes, longitudes, "");
            ret.Add(retRoute);
            return Task.FromResult(ret);

        }

        public Task<Collection<RouteResult>> CreateAsync(double[] latitudes, double[] longitudes, double startDistance, double totalDistance)
        {
            var ret = new Collection<RouteResult>();
            // A route is produced when either array is non-null; when both are null the collection
            // is empty.
            if (latitudes != null || longitudes != null)
            {
                double[] retLongitudes = new double[longitudes.Length];
                double[] retLatitudes = new double[latitudes.Length];
                // Copies are made because RouteResult keeps its arrays by reference, so the
                // returned route does not share storage with the caller's arrays.
                System.Array.Copy(longitudes, retLongitudes, retLongitudes.Length);
                System.Array.Copy(latitudes, retLatitudes, retLatitudes.Length);
                var retRoute = new RouteResult(retLatitudes, retLongitudes, "");
                ret.Add(retRoute);
            }
            return Task.FromResult(ret);
        }
    }
}
