/*
 * Owns the HttpClient used for MapQuest calls. It is built on the MapQuest interceptor handler so
 * each request gets the key appended, and relative request URIs such as the route and static map
 * paths resolve against the fixed base address. Dispose releases the client only once.
 */
using System;
using System.Net.Http;

namespace LORDATIX.Profiles.MapQuestRest
{
    public class MapQuestClient : IHttpService, IDisposable
    {
        private bool disposedValue;

        public HttpClient ApiClient { get; }

        public MapQuestClient(MapQuestHttpInterceptor handler)
        {
            ApiClient = new HttpClient(handler)
            {
                BaseAddress = new Uri("https://www.mapquestapi.com/")
            };
        }

        protected virtual void Dispose(bool disposing)
        {
            if (!disposedValue)
            {
                if (disposing)
                {
                    // Disposing the HttpClient also disposes the handler passed to its
                    // constructor.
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
