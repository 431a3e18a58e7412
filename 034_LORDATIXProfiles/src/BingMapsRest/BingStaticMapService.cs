using System;
using System.IO;
using System.Net.Http;
using System.Drawing;

namespace LORDATIX.Profiles.BingMapsRest
{
    /// <summary>
    /// Fetches a 300×300 PNG road map showing the route between two waypoints.
    /// </summary>
    public class BingStaticMapService
    {
        private readonly HttpClient _httpClient;

        /// <summary>
        /// Creates an instance of a BingStaticMapService.
        /// </summary>
        /// <param name="httpClient">A service providing an HttpClient pointed to the resource's host.</param>
        public BingStaticMapService(IHttpService httpClient)
        {
            _httpClient = httpClient.ApiClient;
        }

        /// <summary>
        /// Returns a bitmap of the route.
        /// </summary>
        /// <param name="startLatitude">Latitude of start location.</param>
        /// <param name="startLongitude">Longitude of start location.</param>
        /// <param name="stopLatitude">Latitude of end location.</param>
        /// <param name="stopLongitude">Longitude of end location.</param>
        /// <returns>A bitmap of the route, or null if the request failed.</returns>
        public async System.Threading.Tasks.Task<Bitmap> CreateAsync(double startLatitude, double startLongitude, double stopLatitude, double stopLongitude)
        {
            Bitmap image = null;
            // Invariant formatting keeps '.' as the decimal mark, which the ',' between latitude
            // and longitude needs.
            string uri1 = FormattableString.Invariant($"Imagery/Map/Road/Routes?fmt=png&mapSize=300,300&optimize=distance&wp.0={startLatitude},{startLongitude}&wp.1={stopLatitude},{stopLongitude}");
            using (var request = new HttpRequestMessage(HttpMethod.Get, uri1))
            {
                HttpResponseMessage apiResponse = await _httpClient.SendAsync(request);
                // Any status outside the success range gives null instead of an exception.
                if (apiResponse.IsSuccessStatusCode)
                {
                    byte[] bytes = await apiResponse.Content.ReadAsByteArrayAsync();
                    // GDI+ needs the stream that backs a Bitmap to stay open while the image is in
                    // use, so the MemoryStream is deliberately not disposed here.
                    image = new Bitmap(new MemoryStream(bytes));
                }
            }
            return image;
        }
    }
}
