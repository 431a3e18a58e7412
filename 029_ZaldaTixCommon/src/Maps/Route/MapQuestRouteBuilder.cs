/*
 * Turns the XML that a MapQuest route service returns for a start and stop coordinate into at most
 * one RouteResult. The response/info/statusCode node must read "0" before any shape points are
 * read. Each latLng node's lat and lng text is then parsed into parallel arrays, and a route is
 * added only when there are at least two points. Any other outcome gives an empty collection. The
 * overload with distances ignores them, and the array-based overload is not supported.
 */
using System.Collections.ObjectModel;
using System.Globalization;
using System.Threading.Tasks;
using System.Xml;
using RalteDex.Maps.MapQuest.Route;

namespace ZaldaTix.Common.Maps.Route
{
    public class MapQuestRouteBuilder : IRouteBuilder
    {
        private readonly MapQuestRouteService _routeService;

        public MapQuestRouteBuilder(MapQuestRouteService routeService)
        {
            _routeService = routeService;
        }

        public async Task<Collection<RouteResult>> CreateAsync(double startLatitude, double startLongitude, double stopLatitude, double stopLongitude)
        {
            // These stay null unless a successful status and two or more shape points are found,
            // and the null test before the result is built depends on that.
            double[] latitudes = null;
            double[] longitudes = null;
            XmlNode _statusResponse = null;
            Collection<RouteResult> results = new Collection<RouteResult>();
            XmlDocument parent = await _routeService.CreateAsync(startLatitude, startLongitude, stopLatitude, stopLongitude);
            if (parent != null)
            {
                _statusResponse = parent.SelectSingleNode("response/info/statusCode");
            }
            // The null-conditional covers both a null document and a document that has no status
            // node.
            if (_statusResponse?.InnerText == "0")
            {
                XmlNodeList children = parent.SelectNodes("response/route/shape/shapePoints/latLng");
                if (children.Count > 1)
                {
                    longitudes = new double[children.Count];
                    latitudes = new double[children.Count];
                    for (int i = 0; i < children.Count; i++)
                    {
                        // The invariant number format makes a '.' decimal separator parse the same
                        // way under any thread culture.
                        longitudes[i] = double.Parse(children[i].SelectSingleNode("lng").InnerText, CultureInfo.InvariantCulture.NumberFormat);
                        latitudes[i] = double.Parse(children[i].SelectSingleNode("lat").InnerText, CultureInfo.InvariantCulture.NumberFormat);
                    }
                }
            }
            if (longitudes != null && latitudes != null)
            {
                var result = new RouteResult(latitudes, longitudes, "");
                results.Add(result);
            }

            return results;
        }

        /// <summary>
        /// startDistance and totalDistance are ignored, so the route is never extended.
        /// </summary>
        public Task<Collection<RouteResult>> CreateAsync(double startLatitude, double startLongitude, double stopLatitude, double stopLongitude, double startDistance, double totalDistance)
        {
            return CreateAsync(startLatitude, startLongitude, stopLatitude, stopLongitude);
        }

        public Task<Collection<RouteResult>> CreateAsync(double[] latitudes, double[] longitudes, double startDistance, double totalDistance)
        {
            throw new System.NotSupportedException();
        }
    }
}
