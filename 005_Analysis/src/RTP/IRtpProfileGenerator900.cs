/*
 * Contract for pushing samples keyed by distance in feet and reading elevation back at a distance
 * or at fixed spacing.
 */
namespace Analysis.RTP
{
    public interface IRtpProfileGenerator900
    {
        double[] Elevation(double ftPerSample);

        double ElevationAt(double ft);

        void ElevationAt(double ft, out double profile, out double a, out double b, out double c);

        void Push(double Feet, double a, double b, double c, double s = 0);
    }
}
