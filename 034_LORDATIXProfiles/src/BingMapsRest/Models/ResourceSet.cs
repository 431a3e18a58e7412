/*
 * Groups the resources in one response; the snap-to-road service reads only the first resource of
 * the first set.
 */
using System.Text.Json.Serialization;

namespace LORDATIX.Profiles.BingMapsRest.Models
{
    public class ResourceSet
    {
        [JsonPropertyName("estimatedTotal")]
        public long EstimatedTotal { get; set; }

        [JsonPropertyName("resources")]
        public Resource[] Resources { get; set; }
    }
}
