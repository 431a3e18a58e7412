/*
 * Supplies the HttpClient for REST requests in this namespace.
 */
using System;
using System.Net.Http;

namespace LORDATIX.Profiles.MapQuestRest
{
    public interface IHttpService : IDisposable
    {
        HttpClient ApiClient { get; }
    }
}
