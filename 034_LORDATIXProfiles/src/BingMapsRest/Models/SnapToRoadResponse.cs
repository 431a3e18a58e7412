/*
 * Resource holding snapped points; two or more produce one route result.
 */
namespace LORDATIX.Profiles.BingMapsRest.Models
{
    public class SnapToRoadResponse: Resource
    {
        public SnappedPoint[] snappedPoints { get; set; }
    }
}
