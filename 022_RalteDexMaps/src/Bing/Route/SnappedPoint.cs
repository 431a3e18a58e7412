/*
 * JSON model of one snapped point: a coordinate plus an Index field that the services never read.
 */
using System.Text.Json.Serialization;

namespace RalteDex.Maps.Bing.Route
{
    public class SnappedPoint
    {
        [JsonPropertyName("coordinate")]
        public Coordinate Coordinate { get; set; }

        [JsonPropertyName("index")]
        public int Index { get; set; }
    }
}
