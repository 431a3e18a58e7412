/*
 * JSON model for path geometry, where each coordinates entry is a pair read as latitude, then
 * longitude.
 */
using System.Text.Json.Serialization;

namespace RalteDex.Maps.Bing.Route
{
    public class Line
    {
        [JsonPropertyName("type")]
        public string Type { get; set; }

        [JsonPropertyName("coordinates")]
        public double[][] Coordinates { get; set; }

    }
}
