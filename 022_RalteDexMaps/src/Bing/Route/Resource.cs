/*
 * Base JSON model for a resource. System.Text.Json uses the "__type" value to create a Route or a
 * SnapToRoadResponse. Type is JsonIgnore'd, so it is never filled from the reply.
 */
using System.Text.Json.Serialization;

namespace RalteDex.Maps.Bing.Route
{
    [JsonPolymorphic(TypeDiscriminatorPropertyName = "__type")]
    [JsonDerivedType(typeof(Route), typeDiscriminator: "Route:http://schemas.microsoft.com/search/local/ws/rest/v1")]
    [JsonDerivedType(typeof(SnapToRoadResponse), typeDiscriminator: "SnapToRoadResponse:http://schemas.microsoft.com/search/local/ws/rest/v1")]
    public class Resource
    {
        [JsonIgnore]
        [JsonPropertyName("__type")]
        public string Type { get; set; }
    }
}
