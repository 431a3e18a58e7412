/*
 * Holds a route as returned by a route service, with its point count fixed when it is constructed.
 */
namespace LORDATIX.Profiles
{
    public class RouteServiceResult
    {
        public int Length { get; }
        public double[] Latitudes { get; }
        public double[] Longitudes { get; }
        public string Source { get; }
        public RouteServiceResult(double[] latitudes, double[] longitudes, string source)
        {
            // copy by reference
            Latitudes = latitudes;
            Longitudes = longitudes;
            // The count is taken from the latitudes array only. RouteBuilder filters routes on it,
            // and a null latitudes array throws here.
            Length = latitudes.Length;
            Source = source;
        }
    }
}
