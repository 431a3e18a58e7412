/*
 * Top-level envelope of a REST reply; the snap-to-road service deserializes it and checks only
 * ResourceSets, never StatusCode or StatusDescription.
 */
using System.Text.Json.Serialization;

namespace LORDATIX.Profiles.BingMapsRest.Models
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
