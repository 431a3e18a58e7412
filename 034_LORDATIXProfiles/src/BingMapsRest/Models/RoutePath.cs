/*
 * Wraps the line geometry of a route resource.
 */
using System.Text.Json.Serialization;

namespace LORDATIX.Profiles.BingMapsRest.Models
{
    public class RoutePath
    {
        [JsonPropertyName("line")]
        public Line Line { get; set; }
    }
}
