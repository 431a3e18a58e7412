/*
 * Base type for response resources; System.Text.Json reads the "__type" discriminator to build
 * Route or SnapToRoadResponse.
 */
using System.Text.Json.Serialization;

namespace LORDATIX.Profiles.BingMapsRest.Models
{
    [JsonPolymorphic(TypeDiscriminatorPropertyName = "__type")]
    [JsonDerivedType(typeof(Route), "Route:http://schemas.microsoft.com/search/local/ws/rest/v1")]
    [JsonDerivedType(typeof(SnapToRoadResponse), "SnapToRoadResponse:http://schemas.microsoft.com/search/local/ws/rest/v1")]
    public class Resource
    {
        /// <summary>
        /// Ignored by the serializer, so it is never filled from JSON.
        /// </summary>
        [JsonIgnore]
        public string Type { get; set; }
    }
}
