/*
 * Fetches a 250×250 PNG static map that marks a start and an end point with circle markers, passes
 * a session value, and decodes the image into a System.Drawing.Bitmap. The relative URL carries
 * Key, so the HttpClient needs a BaseAddress and a key interceptor leaves the URL unchanged. It
 * returns null when the HTTP status is not successful.
 */
using System.Net.Http;
using System.Threading.Tasks;

namespace RalteDex.Maps.MapQuest.StaticMap
{
    public class MapQuestStaticMapService
    {
        public string Key { get; set; } = "";

        private readonly HttpClient _httpClient;

        public MapQuestStaticMapService(System.Net.Http.HttpClient httpClient)
        {
            _httpClient = httpClient;
        }

        /// <summary>
        /// session and Key are inserted as given, without URL encoding.
        /// </summary>
        public async Task<System.Drawing.Bitmap> CreateAsync(
            double startLatitude,
            double startLongitude,
            double stopLatitude,
            double stopLongitude,
            string session)
        {

            System.Drawing.Bitmap image = null;

            // https://developer.mapquest.com/documentation/static-map-api/v5/

            var url = string.Format(System.Globalization.CultureInfo.InvariantCulture
                , "staticmap/v5/map?defaultMarker=none&declutter=true&format=png&scalebar=false&size=250,250" +
                    "&start={0},{1}|circle-start" +
                    "&end={2},{3}|circle-end" +
                    "&session={4}" +
                    "&key={5}"
                , startLatitude
                , startLongitude
                , stopLatitude
                , stopLongitude
                , session
                , Key);

            using (HttpRequestMessage request = new HttpRequestMessage(HttpMethod.Get, url))
            {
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
