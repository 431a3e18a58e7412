/*
 * Holds one latitude and longitude pair; the lowercase names serve as the JSON keys.
 */
namespace LORDATIX.Profiles.BingMapsRest.Models
{
    public class Coordinate
    {
        public double latitude { get; set; }
        public double longitude { get; set; }
    }
}
