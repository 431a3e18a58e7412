/*
 * Top-level JSON reply model. The services read only ResourceSets and rely on the HTTP status
 * rather than StatusCode.
 */
using System.Text.Json.Serialization;

namespace RalteDex.Maps.Bing.Route
{
    public class Response
    {
        [JsonPropertyName("statusCode")]
        public int StatusCode { get; set; }

        [JsonPropertyName("statusDescription")]
        public string StatusDescription { get; set; }

        [JsonPropertyName("resourceSets")]
        public ResourceSet[] ResourceSets { get; set; }
    }
}
