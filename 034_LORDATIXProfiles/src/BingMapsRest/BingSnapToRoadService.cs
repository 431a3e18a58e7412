using System;
using System.Collections.ObjectModel;
using System.Text;
using System.Text.Json;
using System.Net.Http;
using System.IO;
using System.Linq;

using LORDATIX.Profiles.BingMapsRest.Models;

namespace LORDATIX.Profiles.BingMapsRest
{
    /// <summary>
    /// Asks the mapping service to snap coordinates to roads and returns each snapped path as
    /// parallel latitude and longitude arrays.
    /// </summary>
    public class BingSnapToRoadService : IRouteService
    {
        private readonly HttpClient _httpClient;

        /// <summary>
        /// Creates an instance of a BingSnapToRoadService.
        /// </summary>
        /// <param name="httpClient">A service providing an HttpClient pointed to the resource's host.</param>
        public BingSnapToRoadService(IHttpService httpClient)
        {
            _httpClient = httpClient.ApiClient;
        }

        /// <summary>
        /// Returns a route bewtween the provided start and end locations.
        /// </summary>
        /// <param name="startLatitude">Latitude of start location.</param>
        /// <param name="startLongitude">Longitude of start location.</param>
        /// <param name="stopLatitude">Latitude of end location.</param>
        /// <param name="stopLongitude">Longitude of end location.</param>
        /// <returns>A collection of RoutServiceResult objects.</returns>
        public async System.Threading.Tasks.Task<Collection<RouteServiceResult>> CreateAsync(double startLatitude, double startLongitude, double stopLatitude, double stopLongitude)
        {
            Collection<RouteServiceResult> routes;
            // Identical endpoints give no route, so no request is sent and an empty collection is
            // returned.
            if ((startLatitude == stopLatitude) && (startLongitude == stopLongitude))
            {
                routes = new Collection<RouteServiceResult>();
            }
            else
            {
                // Invariant formatting keeps '.' as the decimal mark; a culture using ',' would
                // clash with the ',' and ';' separators in the points list.
                string uri1 = FormattableString.Invariant($"Routes/SnapToRoad?interpolate=true&points={startLatitude},{startLongitude};{stopLatitude},{stopLongitude}");

                routes = await CreateAsync(uri1);
            }
            return routes;
       }

        /// <summary>
        /// Gets a RouteServiceResult from the web service given a collection of latitude and longitudes.
        /// </summary>
        /// <param name="latitudes">An array of latitude coordinates.</param>
        /// <param name="longitudes">An array of longitude coordinates.</param>
        /// <returns>Collection of RouteServiceResult object.</returns>
        public async System.Threading.Tasks.Task<Collection<RouteServiceResult>> CreateAsync(double[] latitudes, double[] longitudes)
        {
            // BuildRoute expects both arrays to be the same length, and it can thin out long
            // inputs before they are sent.
            string route = BuildRoute(latitudes, longitudes);
            string uri1 = FormattableString.Invariant($"Routes/SnapToRoad?interpolate=true&points={route}");
            return await CreateAsync(uri1);
        }

        /// <summary>
        /// Gets a RouteServiceResult from the web service given a relative request uri.
        /// </summary>
        /// <param name="uri">A request uri relative to the service's host.</param>
        /// <returns>A collection of RouteServiceResult objects.</returns>
        private async System.Threading.Tasks.Task<Collection<RouteServiceResult>> CreateAsync(String uri)
        {
            // A failed status, an empty body or an empty resource list all end in an empty
            // collection, never null.
            SnapToRoadResponse snap = null;
            Collection<RouteServiceResult> routeServiceResults = new Collection<RouteServiceResult>();
            Response response = null;
            using (var request = new HttpRequestMessage(HttpMethod.Get, uri))
            {
                HttpResponseMessage apiResponse = await _httpClient.SendAsync(request);
                if (apiResponse.IsSuccessStatusCode)
                {
                    using (Stream stream = await apiResponse.Content.ReadAsStreamAsync())
                    {
                        // The "__type" field decides which Resource subclass is built; see the
                        // attributes on Resource.
                        response = System.Text.Json.JsonSerializer.Deserialize<Response>(stream);
                    }
                }
            }
            if (response?.ResourceSets?.Length > 0)
            {
                if (response.ResourceSets[0].Resources?.Length > 0)
                {
                    // The first resource must deserialize as SnapToRoadResponse, or this cast
                    // throws InvalidCastException.
                    snap = (SnapToRoadResponse)response.ResourceSets[0].Resources[0];
                }
            }
            // A single snapped point is not a path, so fewer than two points give an empty result.
            if(snap?.snappedPoints?.Length > 1)
            {
                double[] lats = new double[snap.snappedPoints.Length];
                double[] lons = new double[snap.snappedPoints.Length];
                for (int j = 0; j < snap.snappedPoints.Length; j++)
                {
                    lats[j] = snap.snappedPoints[j].coordinate.latitude;
                    lons[j] = snap.snappedPoints[j].coordinate.longitude;
                }
                // The third argument is always empty for snapped routes.
                RouteServiceResult route = new RouteServiceResult(lats, lons, "");
                routeServiceResults.Add(route);
            }
            return routeServiceResults;
        }

        /// <summary>
        /// Converts latitude and longitude arrays into a Bing formatted point string.
        /// </summary>
        /// <param name="latitudes">An array of latitude coordinates.</param>
        /// <param name="longitudes">An array of longitude coordinates.</param>
        /// <returns>A Bing formatted point string.</returns>
        private static string BuildRoute(double[] latitudes, double[] longitudes)
        {
            // Fewer than two points give an empty points string, and the request is still sent
            // with it.
            if (latitudes.Length < 2)
            {
                return "";
            }

            StringBuilder routeString = new StringBuilder();

            string fpointString = FormattableString.Invariant($"{latitudes[0]},{longitudes[0]};");

            routeString.Append(fpointString);

            int increment;

            // Up to 50 points are sent one by one. Longer inputs are sampled at a fixed stride,
            // and the first and last points are always included.
            if (latitudes.Length <= 50)
            {
                increment = 1;
            }
            else
            {
                // For example, 100 points give a stride of 100 / 49 = 2, so indices 0, 2, 4 … 98
                // and then 99 are sent.
                increment = latitudes.Length / 49;
            }

            int j = increment;

            // This loop runs at least once, which is safe here because the check above guarantees
            // index 1 exists.
            do
            {
                string spointString = FormattableString.Invariant($"{latitudes[j]},{longitudes[j]};");

                routeString.Append(spointString);

                j = j + increment;
            }
            while (j < latitudes.Length);

            // The final coordinate is appended separately so the route always ends exactly at the
            // last point, whatever the stride.
            j = latitudes.Length - 1;

            string epointString = FormattableString.Invariant($"{latitudes[j]},{longitudes[j]}");

            routeString.Append(epointString);

            return routeString.ToString();
        }
    }
}
