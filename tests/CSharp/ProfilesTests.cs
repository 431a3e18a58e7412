using System;
using System.IO;
using System.Linq;
using System.Net;
using System.Net.Http;
using System.Net.Sockets;
using System.Text;
using System.Threading.Tasks;
using RalteDex.Maps;
using RalteDex.Maps.Azure.Render;
using RalteDex.Maps.Azure.Route;
using RalteDex.Maps.Bing.Route;
using Xunit;

namespace ZaldaTix.Tests
{
    /// <summary>
    /// Tests of the map clients (022) against a small HTTP listener on this machine that answers
    /// one request the way the map service does.
    /// </summary>
    public class ProfilesTests
    {
        private string _request = "";
        private string _body = "";

        private async Task<T> ServeAsync<T>(string answer, Func<HttpClient, Task<T>> call)
        {
            var probe = new TcpListener(IPAddress.Loopback, 0);
            probe.Start();
            int port = ((IPEndPoint)probe.LocalEndpoint).Port;
            probe.Stop();
            var listener = new HttpListener();
            listener.Prefixes.Add($"http://127.0.0.1:{port}/");
            listener.Start();
            Task serving = Task.Run(async () =>
            {
                HttpListenerContext context = await listener.GetContextAsync();
                _request = context.Request.Url.PathAndQuery;
                using (var reader = new StreamReader(context.Request.InputStream))
                {
                    _body = reader.ReadToEnd();
                }
                byte[] bytes = Encoding.UTF8.GetBytes(answer);
                context.Response.ContentType = "application/json";
                context.Response.OutputStream.Write(bytes, 0, bytes.Length);
                context.Response.Close();
            });
            try
            {
                using (var client = new HttpClient { BaseAddress = new Uri($"http://127.0.0.1:{port}/") })
                {
                    T result = await call(client);
                    await serving;
                    return result;
                }
            }
            finally
            {
                listener.Stop();
            }
        }

        [Fact]
        public async Task RouteDirectionsAreRequestedAndParsed()
        {
            const string answer = "{\"type\":\"FeatureCollection\",\"features\":[{\"type\":\"Feature\",\"geometry\":{\"type\":\"MultiLineString\",\"coordinates\":[[[-93.0,45.0],[-93.25,45.25]],[[-93.25,45.25],[-93.5,45.5]]]},\"properties\":{\"distanceInMeters\":13520.5}}],\"alternativeRoutes\":[]}";

            var routes = await ServeAsync(answer, client => new AzureRouteService(client) { Key = "k" }.CreateAsync(45.0, -93.0, 45.5, -93.5));

            Assert.StartsWith("/route/directions?api-version=2025-01-01&subscription-key=k", _request);
            Assert.Contains("[-93,45]", _body);
            Assert.Contains("[-93.5,45.5]", _body);
            RouteServiceResult route = Assert.Single(routes);
            Assert.Equal(new[] { 45.0, 45.25, 45.25, 45.5 }, route.Latitudes);
            Assert.Equal(-93.5, route.Longitudes.Last());
            Assert.Equal(13520.5, route.TravelDistance);
        }

        [Fact]
        public async Task PointsAreSnappedToRoads()
        {
            const string answer = "{\"type\":\"FeatureCollection\",\"features\":[{\"type\":\"Feature\",\"geometry\":{\"type\":\"Point\",\"coordinates\":[-93.0001,45.0001]},\"properties\":{}},{\"type\":\"Feature\",\"geometry\":{\"type\":\"Point\",\"coordinates\":[-93.0101,45.0101]},\"properties\":{}}]}";

            var routes = await ServeAsync(answer, client => new SnapToRoadsService(client) { Key = "k" }.CreateAsync(new[] { 45.0, 45.25 }, new[] { -93.0, -93.25 }));

            Assert.StartsWith("/route/snapToRoads?api-version=2025-01-01&subscription-key=k", _request);
            Assert.Contains("[-93.25,45.25]", _body);
            RouteServiceResult route = Assert.Single(routes);
            Assert.Equal(new[] { 45.0001, 45.0101 }, route.Latitudes);
            Assert.Equal(new[] { -93.0001, -93.0101 }, route.Longitudes);
        }

        [Fact]
        public async Task BingSnapsPointsToRoads()
        {
            const string answer = "{\"resourceSets\":[{\"resources\":[{\"__type\":\"SnapToRoadResponse:http://schemas.microsoft.com/search/local/ws/rest/v1\",\"snappedPoints\":[{\"coordinate\":{\"latitude\":45.0001,\"longitude\":-93.0001},\"index\":0},{\"coordinate\":{\"latitude\":45.2501,\"longitude\":-93.2501},\"index\":1}]}]}]}";

            var routes = await ServeAsync(answer, client => new BingSnapToRoadService(new MapClient(new HttpClientHandler(), client.BaseAddress)).CreateAsync(new[] { 45.0, 45.25 }, new[] { -93.0, -93.25 }));

            Assert.StartsWith("/Routes/SnapToRoad?interpolate=true&points=45,-93;45.25,-93.25", _request);
            RouteServiceResult route = Assert.Single(routes);
            Assert.Equal(new[] { 45.0001, 45.2501 }, route.Latitudes);
            Assert.Equal(new[] { -93.0001, -93.2501 }, route.Longitudes);
        }

        [Fact]
        public async Task AttributionIsAskedForTheBoundsLongitudeFirst()
        {
            const string answer = "{\"copyrights\":[\"<a href=\\\"https://example.invalid\\\">Roads &amp; Co</a>\",\"no link\"]}";

            var names = await ServeAsync(answer, client => new AzureAttributionService(client) { Key = "k" }.GetAttributionAsync(new[] { "microsoft.base.road" }, 12, -93.1, 44.9, -93.0, 45.0));

            Assert.Contains("tilesetId=microsoft.base.road&zoom=12&bounds=-93.1,44.9,-93,45&", _request);
            Assert.Equal(new[] { "Roads & Co" }, names);
        }
    }
}
