/*
 * Fetches a MapQuest shortest-route directions response as XML for a start and stop coordinate and
 * loads it into an XmlDocument. The coordinates are checked first: if any of the four is exactly
 * 0.0 or outside the valid latitude or longitude range, no request is sent. The returned document
 * is not null. When the request is skipped or the status is not a success code, the document is
 * simply empty, so callers must look for nodes rather than test for null.
 */
using System;
using System.IO;
using System.Net.Http;
using System.Threading.Tasks;
using System.Xml;
using LORDATIX.GeoFramework;

namespace LORDATIX.Profiles.MapQuestRest
{
    public class MapQuestRouteService
    {
        // https://www.mapquestapi.com/directions/v2/route?key=YOUR_API_KEY&outFormat=xml&routeType=shortest&timeType=0&narrativeType=none&shapeFormat=raw&generalize=0&manMaps=false&fullShape=true&doReverseGeocode=false&sideOfStreetDisplay=false&from=46.510572,-84.358087 &to=46.555057,-84.318727

        private readonly HttpClient _httpClient;

        public MapQuestRouteService(IHttpService httpClient)
        {
            _httpClient = httpClient.ApiClient;
        }

        public async Task<XmlDocument> CreateAsync(double startLatitude, double startLongitude, double stopLatitude, double stopLongitude)
        {
            string uri;
            string outputFormat = "xml";
            XmlDocument loXML  = new XmlDocument();
            if (startLatitude != 0.0 && 
                startLongitude != 0.0 && 
                stopLatitude != 0.0 && 
                stopLongitude != 0.0 &&
                GeoUtils.IsValidLatitude(startLatitude) && 
                GeoUtils.IsValidLongitude(startLongitude) && 
                GeoUtils.IsValidLatitude(stopLatitude) && 
                GeoUtils.IsValidLongitude(stopLongitude))
            {
                // The parameters ask for a raw, ungeneralized full shape with no narrative or
                // maneuver maps, so the response carries the route's shape points. Invariant
                // formatting keeps '.' as the decimal separator.
                uri = FormattableString.Invariant($"directions/v2/route?&outFormat={outputFormat}&routeType=shortest&timeType=0&narrativeType=none&shapeFormat=raw&generalize=0&manMaps=false&fullShape=true&doReverseGeocode=false&sideOfStreetDisplay=false&from={startLatitude},{startLongitude}&to={stopLatitude},{stopLongitude}");

                using (var request = new HttpRequestMessage(HttpMethod.Get, uri))
                {
                    HttpResponseMessage res = await _httpClient.SendAsync(request);
                    if (res.IsSuccessStatusCode)
                    {
                        using (Stream _stream = await res.Content.ReadAsStreamAsync())
                        {

                            using (XmlReader rdr = XmlReader.Create(_stream, new XmlReaderSettings()))
                            {
                                // The document is loaded through an XmlReader with default
                                // settings, and malformed XML throws here.
                                loXML.Load(rdr);
                            }
                        }

                    }
                }
            }
            return loXML;
        }
    }
}
