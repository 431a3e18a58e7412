/*
 * Fix quality codes 0 to 8, numbered as in the fix quality field of the NMEA GGA sentence.
 */
namespace Packets.NMEA
{
    public enum GgaFixQuality
    {
        Invalid = 0,
        GPS = 1,
        DGPS = 2,
        PPS = 3,
        RealTimeKinematic = 4,
        FloatRTK = 5,
        Estimated = 6,
        Manual = 7,
        Simulation = 8
    }
}
