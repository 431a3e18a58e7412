/*
 * JSON model of one route. BingRouteService takes its points from RoutePath and converts
 * TravelDistance to meters only when DistanceUnit is kilometer.
 */
using System.Text.Json.Serialization;

namespace RalteDex.Maps.Bing.Route
{
    public class Route : Resource
    {
        [JsonPropertyName("distanceUnit")]
        public string DistanceUnit { get; set; }

        [JsonPropertyName("travelDistance")]
        public double TravelDistance { get; set; }

        [JsonPropertyName("routePath")]
        public RoutePath RoutePath { get; set; }
    }
}
