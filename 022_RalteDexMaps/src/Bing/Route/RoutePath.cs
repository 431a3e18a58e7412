/*
 * JSON wrapper that holds the line geometry of a route.
 */
using System.Text.Json.Serialization;

namespace RalteDex.Maps.Bing.Route
{
    public class RoutePath
    {
        [JsonPropertyName("line")]
        public Line Line { get; set; }
    }
}
