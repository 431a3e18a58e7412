/*
 * One point from snap-to-road: its coordinate plus an index value.
 */
namespace LORDATIX.Profiles.BingMapsRest.Models
{
    public class SnappedPoint
    {
        public Coordinate coordinate { get; set; }
        public int index { get; set; }
    }
}
