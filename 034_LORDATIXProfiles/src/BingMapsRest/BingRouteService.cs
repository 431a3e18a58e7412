/*
 * Requests driving routes from the Bing Maps Routes endpoint through an IHttpService's HttpClient,
 * and reduces each route in the JSON response to parallel latitude and longitude arrays. The
 * two-point overload asks for up to three alternatives between wp.0 and wp.1. The array overload
 * first thins the path to at most twelve locations. Both share the private string overload, which
 * sends a GET, deserializes the body into the Response model and passes it to ParseResponse.
 * Identical endpoints, too few points or a non-success status give an empty collection, and send
 * exceptions are not caught here.
 */
using System;
using System.Collections.ObjectModel;
using System.IO;
using System.Net.Http;
using System.Text;
using System.Text.Json;
using System.Threading.Tasks;
using LORDATIX.Profiles.BingMapsRest.Models;

namespace LORDATIX.Profiles.BingMapsRest
{
    public class BingRouteService : IRouteService
    {
        private readonly HttpClient _httpClient;

        public BingRouteService(IHttpService httpClient)
        {
            _httpClient = httpClient.ApiClient;
        }

        public async Task<Collection<RouteServiceResult>> CreateAsync(double startLatitude, double startLongitude, double stopLatitude, double stopLongitude)
        {
            Collection<RouteServiceResult> results;
            // Exact equality on both coordinates means a zero-length request is skipped rather
            // than sent.
            if (startLatitude == stopLatitude && startLongitude == stopLongitude)
            {
                results = new Collection<RouteServiceResult>();
            }
            else
            {
                // Invariant formatting keeps '.' decimals in the coordinates whatever the current
                // culture. routePath is requested so the response carries the line geometry that
                // ParseResponse reads.
                string waypointQuery = FormattableString.Invariant($"Routes?maxSolutions=3&tolerances=0.00001&optimize=distance&ra=excludeItinerary,routePath&wp.0={startLatitude},{startLongitude}&wp.1={stopLatitude},{stopLongitude}");
                results = await CreateAsync(waypointQuery);
            }

            return results;
        }

        public async Task<Collection<RouteServiceResult>> CreateAsync(double[] latitudes, double[] longitudes)
        {
            Collection<RouteServiceResult> results;
            // The early exit is taken only when both arrays are shorter than two.
            if (latitudes.Length < 2 && longitudes.Length < 2)
            {
                results = new Collection<RouteServiceResult>();
            }
            else
            {
                string waypoints = BuildWaypointQuery(latitudes, longitudes);
                string uri = FormattableString.Invariant($"Routes?tolerances=0.00001&optimize=distance&ra=excludeItinerary,routePath&{waypoints}");
                results = await CreateAsync(uri);
            }

            return results;
        }

        /// <summary>
        /// Shared request path. It returns an empty collection when the status is not a success
        /// code, and otherwise whatever routes ParseResponse extracts.
        /// </summary>
        private async Task<Collection<RouteServiceResult>> CreateAsync(string uri)
        {
            Collection<RouteServiceResult> routes = new Collection<RouteServiceResult>();
            using (var request = new HttpRequestMessage(HttpMethod.Get, uri))
            {
                HttpResponseMessage message = await _httpClient.SendAsync(request);
                if (message.IsSuccessStatusCode)
                {
                    using (Stream stream = await message.Content.ReadAsStreamAsync())
                    {
                        Response parent = JsonSerializer.Deserialize<Response>(stream);
                        ParseResponse(parent, routes);
                    }
                }
            }

            return routes;
        }

        /// <summary>
        /// build BingMaps Route waypoint query
        /// locations count: 2 <= 12
        /// </summary>
        /// <param name="latitudes"></param>
        /// <param name="longitudes"></param>
        private static string BuildWaypointQuery(double[] latitudes, double[] longitudes)
        {
            if (latitudes.Length < 2)
            {
                return "";
            }

            // start
            int locationCount = 1;
            StringBuilder sb = new StringBuilder();
            sb.Append(FormattableString.Invariant($"wp.{locationCount}={latitudes[0]},{longitudes[0]}"));

            // viaWayPoints will fill-in remainder of path if long enough
            int step = (latitudes.Length <= 12) ? 1 : latitudes.Length / 11;
            int j = step;
            do
            {
                locationCount++;
                sb.Append(FormattableString.Invariant($"&vwp.{locationCount}={latitudes[j]},{longitudes[j]}"));

                j += step;
            } while ((locationCount < 11) && (j < latitudes.Length));

            // destination
            j = latitudes.Length - 1;

            locationCount++;
            sb.Append(FormattableString.Invariant($"&wp.{locationCount}={latitudes[j]},{longitudes[j]}"));

            return sb.ToString();
        }

        /// <summary>
        /// consume the travel provider response into a concrete list of routes.
        /// </summary>
        /// <param name="response">
        /// the provider response.
        /// </param>
        /// <param name="routes">
        /// conncrete list of routes retreived.
        /// </param>
        private static void ParseResponse(Response response, Collection<RouteServiceResult> routes)
        {
            // Only the first resource set is read, and each of its resources is cast to a Route.
            if (response.ResourceSets?.Length > 0 && response.ResourceSets[0].Resources != null)
            {
                foreach (Resource item in response.ResourceSets[0].Resources)
                {
                    Models.Route route = (Models.Route)item;
                    Line _line = route.RoutePath.Line;
                    // Routes without a line are skipped.
                    if (_line != null)
                    {
                        double[] latitudes = new double[_line.Coordinates.Length];
                        double[] longitudes = new double[_line.Coordinates.Length];
                        for (int i = 0; i < _line.Coordinates.Length; i++)
                        {
                            // Each coordinate pair is read as latitude first, then longitude.
                            latitudes[i] = _line.Coordinates[i][0];
                            longitudes[i] = _line.Coordinates[i][1];
                        }
                        var result = new RouteServiceResult(latitudes, longitudes, "");
                        routes.Add(result);

                    }

                }

            }
        }
    }
}
