/*
 * Owns the HttpClient that Bing Maps REST calls go through. The client is built on the supplied
 * interceptor handler, so every request passes through its key-appending SendAsync, and relative
 * request URIs resolve against the fixed base address. Dispose releases the client only once.
 */
using System;
using System.Net.Http;

namespace LORDATIX.Profiles.BingMapsRest
{
    public class BingMapsClient : IHttpService, IDisposable
    {
        private bool disposedValue;

        public HttpClient ApiClient { get; }

        public BingMapsClient(BingMapsHttpInterceptor handler)
        {
            ApiClient = new HttpClient(handler)
            {
                BaseAddress = new Uri("https://dev.virtualearth.net/REST/v1/")
            };
        }

        protected virtual void Dispose(bool disposing)
        {
            if (!disposedValue)
            {
                if (disposing)
                {
                    // Disposing an HttpClient built with the handler constructor also disposes
                    // that handler.
                    ApiClient?.Dispose();
                }
                disposedValue = true;
            }
        }

        public void Dispose()
        {
            Dispose(disposing: true);
            GC.SuppressFinalize(this);
        }
    }
}
