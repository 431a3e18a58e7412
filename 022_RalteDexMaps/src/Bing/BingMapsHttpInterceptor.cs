/*
 * Appends a key query parameter to each outgoing request whose URL has none, reading Key at send
 * time, then forwards the request to the base HttpClientHandler.
 */
namespace RalteDex.Maps.Bing
{
    public class BingMapsHttpInterceptor : System.Net.Http.HttpClientHandler
    {
        public string Key { set; get; }

        public BingMapsHttpInterceptor() : this("") { }

        public BingMapsHttpInterceptor(string key)
        {
            Key = key;
        }

        protected override async System.Threading.Tasks.Task<System.Net.Http.HttpResponseMessage> SendAsync(System.Net.Http.HttpRequestMessage request, System.Threading.CancellationToken cancellationToken)
        {
            if (request.RequestUri != null)
            {
                string url = request.RequestUri.ToString();
                // A URL that already has a key, such as one BingRouteService builds, passes
                // through unchanged, so a key in the URL takes priority over Key.
                if (!url.Contains("?key=") && !url.Contains("&key="))
                {
                    request.RequestUri = new System.Uri(url + "&key=" + Key);
                }
            }
            return await base.SendAsync(request, cancellationToken);
        }
    }
}
