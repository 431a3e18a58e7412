/*
 * Message handler that appends the MapQuest key as a "&key=" query parameter to each request URI
 * that does not already contain "?key=" or "&key=", then forwards the request. The request paths
 * built by the MapQuest services in this code already contain a '?', so the key joins their query
 * string.
 */
using System;
using System.Net.Http;
using System.Threading;
using System.Threading.Tasks;

namespace LORDATIX.Profiles.MapQuestRest
{
    public class MapQuestHttpInterceptor : HttpClientHandler
    {
        public string Key { get; set; }

        public MapQuestHttpInterceptor()
        {
            // The key is empty until one is assigned through Key.
            Key = "";
        }

        public MapQuestHttpInterceptor(string key)
        {
            Key = key;
        }

        protected override async Task<HttpResponseMessage> SendAsync(HttpRequestMessage request, CancellationToken cancellationToken)
        {
            if (request.RequestUri != null)
            {
                string uri = request.RequestUri.ToString();
                if (!(uri.Contains("?key=") || uri.Contains("&key=")))
                {
                    request.RequestUri = new Uri(uri + "&key=" + Key);
                }
            }
            return await base.SendAsync(request, cancellationToken);
        }
    }
}
