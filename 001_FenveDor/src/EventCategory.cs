/*
 * Seven groups that event kinds fall into, valued 0 through 6.
 */
namespace FenveDor
{
    public enum EventCategory
    {
        BeginningEnd,
        Event,
        Ignore,
        Key,
        GPS,
        StationEquation,
        Other
    }
}
