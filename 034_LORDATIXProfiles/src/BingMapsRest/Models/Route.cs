/*
 * A resource whose route path carries the line geometry of the route.
 */
using System.Text.Json.Serialization;

namespace LORDATIX.Profiles.BingMapsRest.Models
{
    public class Route : Resource
    {
        [JsonPropertyName("routePath")]
        public RoutePath RoutePath { get; set; }
    }
}
