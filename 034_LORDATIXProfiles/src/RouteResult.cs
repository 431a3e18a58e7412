/*
 * Get-only holder for one route's parallel latitude and longitude arrays plus a source label, as
 * returned by the route builders.
 */
namespace LORDATIX.Profiles
{
    public class RouteResult
    {
        public double[] Latitudes { get; }
        public double[] Longitudes { get; }
        public string Source { get; }
        public RouteResult(double[] latitudes, double[] longitudes, string source)
        {
            // copy by reference
            Latitudes = latitudes;
            // Because the arrays are not copied, later changes to them show through this result.
            Longitudes = longitudes;
            Source = source;
        }
    }
}
