/*
 * Models a line's geometry as a type name plus coordinates, each inner array being one point.
 */
using System.Text.Json.Serialization;

namespace LORDATIX.Profiles.BingMapsRest.Models
{
    public class Line
    {
        [JsonPropertyName("type")]
        public string Type { get; set; }

        [JsonPropertyName("coordinates")]
        public double[][] Coordinates { get; set; }
    }
}
