/*
 * Downloads a 250 by 250 PNG static map from MapQuest with circle markers at the start and stop
 * coordinates and decodes it into a Bitmap. The session value is passed through unchanged, and a
 * non-success status returns null.
 */
using System;
using System.Drawing;
using System.IO;
using System.Net.Http;
using System.Threading.Tasks;

namespace LORDATIX.Profiles.MapQuestRest
{
    public class MapQuestStaticMapService
    {
        // http://www.mapquestapi.com/staticmap/v5/map?key=YOUR_API_KEY&defaultMarker=none&declutter=true&format=png&scalebar=false&size=250,250&start=46.510572,-84.358087|circle-start&end=46.555057,-84.318727|circle-end

        private readonly HttpClient _httpClient;

        public MapQuestStaticMapService(IHttpService httpClient)
        {
            _httpClient = httpClient.ApiClient;
        }

        public async Task<Bitmap> CreateAsync(double startLatitude, double startLongitude, double stopLatitude, double stopLongitude, string session)
        {
            Bitmap image = null;
            var uri = FormattableString.Invariant($"staticmap/v5/map?defaultMarker=none&declutter=true&format=png&scalebar=false&size=250,250&start={startLatitude},{startLongitude}|circle-start&end={stopLatitude},{stopLongitude}|circle-end&session={session}");
            using (var request = new HttpRequestMessage(HttpMethod.Get, uri))
            {
                HttpResponseMessage res = await _httpClient.SendAsync(request);
                if (res.IsSuccessStatusCode)
                {
                    byte[] buffer = await res.Content.ReadAsByteArrayAsync();
                    // The MemoryStream is left open because a Bitmap built from a stream needs
                    // that stream for its whole lifetime.
                    image = new Bitmap(new MemoryStream(buffer));
                }
            }
            return image;
        }
    }
}
