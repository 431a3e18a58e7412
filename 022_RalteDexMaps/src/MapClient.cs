/*
 * Owns one HttpClient that the map services share through ApiClient. The client can be built on a
 * key-appending handler and given a base address, so services can send relative paths. Disposing
 * the MapClient disposes that client.
 */
namespace RalteDex.Maps
{
    public class MapClient : System.IDisposable, IHttpService
    {
        /// <summary>
        /// The base addresses end in a slash so relative paths are appended: Routes against the
        /// Bing address resolves to .../REST/v1/Routes, while without the slash it would become
        /// .../REST/Routes.
        /// </summary>
        public const string AzureMapsAddress = "https://atlas.microsoft.com/";
        public const string BingMapsAddress = "https://dev.virtualearth.net/REST/v1/";
        public const string MapQuestAddress = "https://www.mapquestapi.com/";

        private bool disposedValue;

        public System.Net.Http.HttpClient ApiClient { get; }

        public MapClient()
        {
            ApiClient = new System.Net.Http.HttpClient();
        }

        public MapClient(System.Net.Http.HttpClientHandler handler)
        {
            // The HttpClient takes ownership of the handler and disposes it together with itself.
            ApiClient = new System.Net.Http.HttpClient(handler);
        }

        public MapClient(System.Net.Http.HttpClientHandler handler, string baseAddress)
        {
            ApiClient = new System.Net.Http.HttpClient(handler);
            // The string must be an absolute URI, or new Uri throws.
            ApiClient.BaseAddress = new System.Uri(baseAddress);
        }

        public MapClient(System.Net.Http.HttpClientHandler handler, System.Uri baseAddress)
        {
            ApiClient = new System.Net.Http.HttpClient(handler);
            ApiClient.BaseAddress = baseAddress;
        }

        protected virtual void Dispose(bool disposing)
        {
            // This flag makes repeated Dispose calls do nothing.
            if (!disposedValue)
            {
                if (disposing)
                {
                    ApiClient?.Dispose();
                }

                disposedValue = true;
            }
        }

        public void Dispose()
        {
            Dispose(true);
            System.GC.SuppressFinalize(this);
        }
    }
}
