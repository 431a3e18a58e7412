/*
 * Route providers implement both overloads, one taking a start/stop pair and one taking parallel
 * latitude and longitude arrays, each returning zero or more routes.
 */
using System.Collections.ObjectModel;
using System.Threading.Tasks;

namespace RalteDex.Maps
{
	public interface IRouteService
	{
		Task<ReadOnlyCollection<RouteServiceResult>> CreateAsync(double startLatitude, double startLongitude, double stopLatitude, double stopLongitude);
		Task<ReadOnlyCollection<RouteServiceResult>> CreateAsync(double[] latitudes, double[] longitudes);
	}
}
