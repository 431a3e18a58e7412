/*
 * Contract for getting RouteServiceResult collections between two locations or through paired
 * coordinate arrays; BingSnapToRoadService implements both overloads.
 */
using System.Collections.ObjectModel;
using System.Threading.Tasks;

namespace LORDATIX.Profiles
{
    public interface IRouteService
    {
        Task<Collection<RouteServiceResult>> CreateAsync(double startLatitude, double startLongitude, double stopLatitude, double stopLongitude);

        Task<Collection<RouteServiceResult>> CreateAsync(double[] latitudes, double[] longitudes);
    }
}
