/*
 * Integer codes 0 to 5 for event kinds, with NoEvent as 0 and the default.
 */
namespace FenveDor
{
    public enum EventDefinition
    {
        NoEvent = 0,

        Arrow = 1,

        IgnoredData = 2,

        SegmentKey = 3,

        GPSMarker = 4,

        TextureStart = 5
    }
}
