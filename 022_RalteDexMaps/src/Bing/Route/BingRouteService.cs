/*
 * Requests road routes between coordinates and turns each route in the JSON reply into a
 * RouteServiceResult holding its path points and its distance in meters. Both public CreateAsync
 * overloads build a relative request URI that carries Key, then share the private CreateAsync.
 * That overload sends the URI through the injected HttpClient, deserializes the body into the
 * Response model and hands it to ParseResponse. The multi-point overload first thins its input
 * through BuildWaypointQuery. A failed HTTP status gives an empty collection rather than an
 * exception.
 */
using System;
using System.Collections.ObjectModel;
using System.Linq;
using System.Net.Http;
using System.Threading.Tasks;
using System.Text.Json;
using System.Text;

namespace RalteDex.Maps.Bing.Route
{
    public class BingRouteService : IRouteService
    {
        /// <summary>
        /// Inserted into every request URI. If it is left empty, the URI still has an empty key
        /// parameter, so an interceptor on the client will not add its own.
        /// </summary>
        public string Key { get; set; } = "";

        private readonly HttpClient _httpClient;

        public BingRouteService(System.Net.Http.HttpClient httpClient)
        {
            _httpClient = httpClient;
        }

        public async Task<ReadOnlyCollection<RouteServiceResult>> CreateAsync(double startLatitude, double startLongitude, double stopLatitude, double stopLongitude)
        {
            // When start and stop are identical, an empty result is returned without sending any
            // request.
            if (startLatitude == stopLatitude && startLongitude == stopLongitude)
                return new ReadOnlyCollection<RouteServiceResult>(new Collection<RouteServiceResult>());

            // InvariantCulture keeps a dot as the decimal separator, so 47.6 does not become 47,6
            // under a comma-decimal culture. The path is relative, so the HttpClient needs a
            // BaseAddress.
            var uri = string.Format(System.Globalization.CultureInfo.InvariantCulture
              , "Routes?maxSolutions=3&tolerances=0.00001&optimize=distance&ra=excludeItinerary,routePath" +
                 "&wp.0={0},{1}&wp.1={2},{3}&key={4}"
              , startLatitude
              , startLongitude
              , stopLatitude
              , stopLongitude
              , Key);

            return new ReadOnlyCollection<RouteServiceResult>(await CreateAsync(uri));
        }

        /// <summary>
        /// Sends many points as one route: the first point is the start, the last is the end, and
        /// up to ten sampled via points lie in between.
        /// </summary>
        public async Task<ReadOnlyCollection<RouteServiceResult>> CreateAsync(double[] latitudes, double[] longitudes)
        {
            // The arrays are read pairwise by index, so longitudes needs at least as many entries
            // as latitudes.
            if (latitudes.Length < 2 && longitudes.Length < 2)
                return new ReadOnlyCollection<RouteServiceResult>(new Collection<RouteServiceResult>());

            var waypointQuery = BuildWaypointQuery(latitudes, longitudes);
            var uri = string.Format(System.Globalization.CultureInfo.InvariantCulture
              , "Routes?tolerances=0.00001&optimize=distance&ra=excludeItinerary,routePath&{0}&key={1}"
              , waypointQuery
              , Key);

            return new ReadOnlyCollection<RouteServiceResult>(await CreateAsync(uri));
        }

        private async Task<Collection<RouteServiceResult>> CreateAsync(string uri)
        {
            var results = new Collection<RouteServiceResult>();
            using (HttpRequestMessage request = new HttpRequestMessage(HttpMethod.Get, uri))
            {
                HttpResponseMessage response = await _httpClient.SendAsync(request);
                // A non-success status leaves the collection empty instead of throwing.
                if (response.IsSuccessStatusCode)
                {
                    using (var stream = await response.Content.ReadAsStreamAsync())
                    {
                        var body = JsonSerializer.Deserialize<Response>(stream);
                        ParseResponse(body, results);
                    }
                }
            }

            return results;
        }

        private static string BuildWaypointQuery(double[] latitudes, double[] longitudes)
        {
            if (latitudes.Length < 2)
                return "";

            // Numbering starts at wp.1 here, while the two-point overload starts at wp.0.
            var viaId = 1;
            var sb = new StringBuilder();
            sb.Append(System.FormattableString.Invariant($"wp.{viaId}={latitudes[0]},{longitudes[0]}"));

            // Caps the request at 12 waypoints. Inputs of up to 12 points use stride 1. For 30
            // points the stride is 30 / 11 = 2, so via points come from indices 2, 4 … 20 until
            // viaId reaches 11, and index 29 ends the route.
            var stride = latitudes.Length <= 12 ? 1 : latitudes.Length / (12 - 1);

            for (int i = stride; i < latitudes.Length; i += stride)
            {
                viaId++;
                sb.Append(System.FormattableString.Invariant($"&vwp.{viaId}={latitudes[i]},{longitudes[i]}"));

                if (viaId >= 11) break;
            }

            var lastIndex = latitudes.Length - 1;
            viaId++;
            sb.Append(System.FormattableString.Invariant($"&wp.{viaId}={latitudes[lastIndex]},{longitudes[lastIndex]}"));

            return sb.ToString();
        }

        private static void ParseResponse(Response response, Collection<RouteServiceResult> routes)
        {
            if (response.ResourceSets != null && response.ResourceSets.Length > 0)
            {
                if (response.ResourceSets[0].Resources != null)
                {
                    // Cast throws InvalidCastException if any resource in the first set is not a
                    // Route.
                    foreach (Route rt in response.ResourceSets[0].Resources.Cast<Route>())
                    {
                        var line = rt.RoutePath.Line;
                        if (line != null)
                        {
                            var latitudes = new double[line.Coordinates.Length];
                            var longitudes = new double[line.Coordinates.Length];
                            var travelDistance = 0.0;

                            for (int i = 0; i < line.Coordinates.Length; i++)
                            {
                                // Each coordinate pair is read as latitude first, then longitude.
                                latitudes[i] = line.Coordinates[i][0];
                                longitudes[i] = line.Coordinates[i][1];
                            }


                            // Any other unit leaves travelDistance at 0. A distance of 12.5
                            // kilometers becomes 12500 meters.
                            if (string.Equals(rt.DistanceUnit, "Kilometer", StringComparison.OrdinalIgnoreCase))
                            {
                                // Convert from  kilometers to meters.
                                travelDistance = rt.TravelDistance * 1000.0;
                            }

                            // Source is left empty.
                            routes.Add(new RouteServiceResult(latitudes, longitudes, travelDistance, ""));
                        }
                    }
                }
            }
        }
    }
}
