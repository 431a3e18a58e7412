/*
 * Holds one route as parallel latitude and longitude arrays with a source label; the arrays are
 * kept as given, not copied.
 */
namespace ZaldaTix.Common.Maps.Route
{
    public class RouteResult
    {
        public double[] Latitudes { get; }
        public double[] Longitudes { get; }
        public string Source { get; }

        public RouteResult(double[] latitudes, double[] longitudes, string source)
        {
            Latitudes = latitudes;
            Longitudes = longitudes;
            Source = source;
        }
    }
}
