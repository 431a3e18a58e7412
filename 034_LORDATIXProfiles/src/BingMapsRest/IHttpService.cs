/*
 * Supplies the HttpClient, already aimed at the host, that the Bing services send their relative
 * request URIs through.
 */
using System;
using System.Net.Http;

namespace LORDATIX.Profiles.BingMapsRest
{
    public interface IHttpService : IDisposable
    {
        HttpClient ApiClient { get; }
    }
}
