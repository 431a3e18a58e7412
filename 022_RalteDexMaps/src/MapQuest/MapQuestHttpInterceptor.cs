/*
 * Appends a key query parameter to each outgoing request whose URL has none, reading Key at send
 * time, then forwards the request to the base HttpClientHandler.
 */
namespace RalteDex.Maps.MapQuest
{
    public class MapQuestHttpInterceptor : System.Net.Http.HttpClientHandler
    {
        public string Key { set; get; }

        public MapQuestHttpInterceptor() : this("") { }

        public MapQuestHttpInterceptor(string key)
        {
            Key = key;
        }

        protected override async System.Threading.Tasks.Task<System.Net.Http.HttpResponseMessage> SendAsync(System.Net.Http.HttpRequestMessage request, System.Threading.CancellationToken cancellationToken)
        {

            if (request.RequestUri != null)
            {
                string url = request.RequestUri.ToString();
                // MapQuestRouteService and MapQuestStaticMapService already put a key in their
                // URLs, so those requests pass through unchanged.
                if (!url.Contains("?key=") && !url.Contains("&key="))
                {
                    request.RequestUri = new System.Uri(url + "&key=" + Key);
                }
            }

            return await base.SendAsync(request, cancellationToken);
        }
    }
}
