/*
 * Adds a subscription key to outgoing requests: before each send it looks for a subscription-key
 * parameter in the URL and, if there is none, appends one with the current Key, then passes the
 * request to the base HttpClientHandler.
 */
namespace RalteDex.Maps.Azure
{
    public class AzureMapsHttpInterceptor : System.Net.Http.HttpClientHandler
    {
        public string Key { set; get; }

        /// <summary>
        /// Starts with an empty Key. Key is read on every send, so it can be set later.
        /// </summary>
        public AzureMapsHttpInterceptor() : this("") { }

        public AzureMapsHttpInterceptor(string key)
        {
            Key = key;
        }

        protected override async System.Threading.Tasks.Task<System.Net.Http.HttpResponseMessage> SendAsync(System.Net.Http.HttpRequestMessage request, System.Threading.CancellationToken cancellationToken)
        {

            if (request.RequestUri != null)
            {
                string url = request.RequestUri.ToString();
                if (!url.Contains("?subscription-key=") && !url.Contains("&subscription-key="))
                {
                    request.RequestUri = new System.Uri(url + "&subscription-key=" + Key);
                }
            }

            return await base.SendAsync(request, cancellationToken);
        }
    }
}
