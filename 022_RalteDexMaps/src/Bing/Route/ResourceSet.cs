/*
 * JSON model for one resource set. The services read only the Resources array of the first set.
 */
using System.Text.Json.Serialization;

namespace RalteDex.Maps.Bing.Route
{
    public class ResourceSet
    {
        [JsonPropertyName("estimatedTotal")]
        public long EstimatedTotal { get; set; }

        [JsonPropertyName("resources")]
        public Resource[] Resources { get; set; }
    }
}
