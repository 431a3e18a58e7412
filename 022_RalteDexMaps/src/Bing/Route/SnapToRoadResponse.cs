/*
 * Snap-to-road resource selected by the "__type" discriminator, carrying the snapped points.
 */
using System.Text.Json.Serialization;

namespace RalteDex.Maps.Bing.Route
{
    public class SnapToRoadResponse : Resource
    {
        [JsonPropertyName("snappedPoints")]
        public SnappedPoint[] SnappedPoints { get; set; }
    }
}
