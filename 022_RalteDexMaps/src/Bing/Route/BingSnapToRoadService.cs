/*
 * Snaps coordinates to roads and returns the snapped path as one RouteServiceResult. Both public
 * overloads build a relative SnapToRoad URI that holds no key, so any key has to come from a
 * handler on the shared ApiClient, such as BingMapsHttpInterceptor. The private CreateAsync sends
 * the request and deserializes the reply into Response. It then uses only the first resource of
 * the first set and copies its snapped points into parallel latitude and longitude arrays. A
 * failed status or an empty reply gives an empty collection.
 */
using System;
using System.Collections.ObjectModel;
using System.Linq;
using System.Net.Http;
using System.Text;
using System.Text.Json;
using System.Threading.Tasks;

// https://learn.microsoft.com/en-us/bingmaps/rest-services/routes/snap-to-road
// https://learn.microsoft.com/en-us/bingmaps/rest-services/json-schema

namespace RalteDex.Maps.Bing.Route
{
    public class BingSnapToRoadService : IRouteService
    {
        private readonly HttpClient _httpClient;

        /// <summary>
        /// The HttpClient is borrowed from the IHttpService, so this class never disposes it.
        /// </summary>
        public BingSnapToRoadService(IHttpService httpClient)
        {
            _httpClient = httpClient.ApiClient;
        }

        public async Task<ReadOnlyCollection<RouteServiceResult>> CreateAsync(double startLatitude, double startLongitude, double stopLatitude, double stopLongitude)
        {
            // When start and stop are identical, an empty result is returned without sending any
            // request.
            if (startLatitude == stopLatitude && startLongitude == stopLongitude)
                return new ReadOnlyCollection<RouteServiceResult>(new Collection<RouteServiceResult>());

            var uri = string.Format(System.Globalization.CultureInfo.InvariantCulture
              , "Routes/SnapToRoad?interpolate=true&points={0},{1};{2},{3}"
              , startLatitude
              , startLongitude
              , stopLatitude
              , stopLongitude);

            var results = await CreateAsync(uri);
            return new ReadOnlyCollection<RouteServiceResult>(results);
        }

        public async Task<ReadOnlyCollection<RouteServiceResult>> CreateAsync(double[] latitudes, double[] longitudes)
        {
            // There is no length check here. With fewer than two points BuildRoute returns an
            // empty string and the request is still sent.
            var route = BuildRoute(latitudes, longitudes);
            var uri = string.Format(System.Globalization.CultureInfo.InvariantCulture
              , "Routes/SnapToRoad?interpolate=true&points={0}"
              , route);

            return new ReadOnlyCollection<RouteServiceResult>(await CreateAsync(uri));
        }

        private async Task<Collection<RouteServiceResult>> CreateAsync(string uri)
        {
            SnapToRoadResponse snapToRoadResponse = null;
            var results = new Collection<RouteServiceResult>();
            Response response = null;

            using (HttpRequestMessage request = new HttpRequestMessage(HttpMethod.Get, uri))
            {
                HttpResponseMessage httpResponse = await _httpClient.SendAsync(request);
                if (httpResponse.IsSuccessStatusCode)
                {
                    using (var stream = await httpResponse.Content.ReadAsStreamAsync())
                    {
                        response = JsonSerializer.Deserialize<Response>(stream);
                    }
                }
            }

            // If any link in the chain is null, the comparison is false, so a missing body or
            // missing sets are treated as "no result".
            if (response?.ResourceSets?.Length > 0)
            {
                if (response.ResourceSets[0].Resources?.Length > 0)
                {
                    // The cast throws if the first resource was deserialized as a Route rather
                    // than a SnapToRoadResponse.
                    snapToRoadResponse = (SnapToRoadResponse)response.ResourceSets[0].Resources[0];
                }
            }

            // At least two snapped points are needed. A single point gives no result.
            if (snapToRoadResponse?.SnappedPoints?.Length > 1)
            {
                var latitudes = new double[snapToRoadResponse.SnappedPoints.Length];
                var longitudes = new double[snapToRoadResponse.SnappedPoints.Length];

                for (int i = 0; i < snapToRoadResponse.SnappedPoints.Length; i++)
                {
                    latitudes[i] = snapToRoadResponse.SnappedPoints[i].Coordinate.Latitude;
                    longitudes[i] = snapToRoadResponse.SnappedPoints[i].Coordinate.Longitude;
                }

                // The distance is 0.0 because the snap-to-road model carries no distance.
                results.Add(new RouteServiceResult(latitudes, longitudes, 0.0, ""));
            }

            return results;
        }

        private static string BuildRoute(double[] latitudes, double[] longitudes)
        {
            if (latitudes.Length < 2)
                return "";

            var sb = new StringBuilder();
            sb.Append(FormattableString.Invariant($"{latitudes[0]},{longitudes[0]};"));

            // Up to 50 points use stride 1. For 120 points the stride is 120 / 49 = 2, which sends
            // index 0, then 2, 4 … 118, then 119, for 61 points in all.
            var stride = latitudes.Length <= 50 ? 1 : latitudes.Length / (50 - 1);

            for (int i = stride; i < latitudes.Length; i += stride)
            {
                sb.Append(FormattableString.Invariant($"{latitudes[i]},{longitudes[i]};"));
            }

            var lastIndex = latitudes.Length - 1;
            // The last point is written without a trailing semicolon, so semicolons appear only
            // between points.
            sb.Append(FormattableString.Invariant($"{latitudes[lastIndex]},{longitudes[lastIndex]}"));

            return sb.ToString();
        }
    }
}
