/*
 * Six GPS link states, from No_Receiver as 0 through Interpolated as 5.
 */
namespace FenveDor
{
    public enum GpsLinkStatus
    {
        No_Receiver,

        Invalid,

        Dead_Reckoning,

        GPS,

        DGPS,

        Interpolated
    }
}
