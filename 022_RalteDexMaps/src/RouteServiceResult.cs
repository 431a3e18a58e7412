/*
 * Holds one route as parallel latitude and longitude arrays, plus a travel distance and a source
 * label.
 */
namespace RalteDex.Maps
{
    public class RouteServiceResult
    {
        public int Length { get;}
        public double[] Latitudes { get; }
        public double[] Longitudes { get; }
        public double TravelDistance { get; }
        public string Source { get; }

        public RouteServiceResult(double[] latitudes, double[] longitudes, double travelDistance, string source)
        {
            Latitudes = latitudes;
            Longitudes = longitudes;
            // Length comes from latitudes alone, and both arrays are kept by reference.
            Length = latitudes.Length;
            TravelDistance = travelDistance;
            Source = source;
        }
    }
}
