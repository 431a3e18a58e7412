/*
 * Fetches a 300×300 PNG road map of a distance-optimized route between two points and decodes it
 * into a System.Drawing.Bitmap. It sends a relative URL with no key through the ApiClient of an
 * IHttpService, so the base address and any key come from how that client was built, for example
 * by MapClient with BingMapsHttpInterceptor. It returns null when the HTTP status is not
 * successful.
 */
using System.Net.Http;
using System.Threading.Tasks;

namespace RalteDex.Maps.Bing.StaticMap
{
    public class BingStaticMapService
    {
        private readonly HttpClient _httpClient;

        public BingStaticMapService(IHttpService httpClient)
        {
            _httpClient = httpClient.ApiClient;
        }

        public async Task<System.Drawing.Bitmap> CreateAsync(
            double startLatitude,
            double startLongitude,
            double stopLatitude,
            double stopLongitude)
        {
            System.Drawing.Bitmap image = null;

            var url = string.Format(System.Globalization.CultureInfo.InvariantCulture
                , "Imagery/Map/Road/Routes?fmt=png&mapSize=300,300&optimize=distance" +
                 "&wp.0={0},{1}&wp.1={2},{3}"
                , startLatitude
                , startLongitude
                , stopLatitude
                , stopLongitude);

            using (HttpRequestMessage request = new HttpRequestMessage(HttpMethod.Get, url))
            {
                // An exception from sending, such as a network failure, propagates to the caller.
                HttpResponseMessage response = await _httpClient.SendAsync(request);
                if (response.IsSuccessStatusCode)
                {
                    var imageBytes = await response.Content.ReadAsByteArrayAsync();
                    // The MemoryStream stays open because a Bitmap built from a stream needs that
                    // stream for the Bitmap's whole lifetime.
                    image = new System.Drawing.Bitmap(new System.IO.MemoryStream(imageBytes));
                }
            }

            return image;
        }
    }
}
