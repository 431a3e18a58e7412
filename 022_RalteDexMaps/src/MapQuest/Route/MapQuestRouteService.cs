/*
 * Fetches a shortest route between two points from a directions endpoint as XML and returns it
 * loaded into an XmlDocument. The URL is relative, formatted with InvariantCulture, and carries
 * Key directly. The HttpClient passed in therefore needs a BaseAddress such as MapQuestAddress,
 * and a key interceptor on it leaves the URL alone.
 */
using System;
using System.Net.Http;
using System.Threading.Tasks;
using System.Xml;

namespace RalteDex.Maps.MapQuest.Route
{
    public class MapQuestRouteService
    {
        public string Key { get; set; } = "";

        private readonly HttpClient _httpClient;

        /// <summary>
        /// This takes a raw HttpClient rather than an IHttpService, and it never disposes the
        /// client.
        /// </summary>
        public MapQuestRouteService(System.Net.Http.HttpClient httpClient)
        {
            _httpClient = httpClient;
        }

        public async Task<System.Xml.XmlDocument> CreateAsync(
            double startLatitude,
            double startLongitude,
            double stopLatitude,
            double stopLongitude)
        {

            string url;
            // This value must stay xml, because the body is parsed only as XML below.
            string format = "xml";
            // Created up front so that a failed request returns an empty document with no
            // DocumentElement rather than null.
            XmlDocument loXML = new XmlDocument();

            // https://developer.mapquest.com/documentation/directions-api/v2/route/get/
            // https://developer.mapquest.com/documentation/directions-api/v2/route/get/#optional-request-parameters--options-
            // https://developer.mapquest.com/documentation/directions-api/v2/route/get/response/
            // https://developer.mapquest.com/documentation/directions-api/v2/guides/manuever-types/
            // 
            // https://developer.mapquest.com/documentation/directions-api/v2/route/post/
            // https://developer.mapquest.com/documentation/directions-api/v2/static-map/get/

            url = string.Format(System.Globalization.CultureInfo.InvariantCulture
                , "directions/v2/route?&outFormat={0}&routeType=shortest&timeType=0&narrativeType=none&shapeFormat=raw&generalize=0&manMaps=false&fullShape=true&doReverseGeocode=false&sideOfStreetDisplay=false" +
                    "&from={1},{2}" +
                    "&to={3},{4}" +
                    "&key={5}"
                , format
                , startLatitude
                , startLongitude
                , stopLatitude
                , stopLongitude
                , Key);

            using (HttpRequestMessage request = new HttpRequestMessage(HttpMethod.Get, url))
            {
                // An exception from sending, such as a network failure, propagates to the caller.
                HttpResponseMessage response = await _httpClient.SendAsync(request);
                if (response.IsSuccessStatusCode)
                {
                    using (System.IO.Stream stream = await response.Content.ReadAsStreamAsync())
                    {
                        using (XmlReader reader = XmlReader.Create(stream, new XmlReaderSettings()))
                        {
                            // Load throws XmlException if the body is not well-formed XML.
                            loXML.Load(reader);
                        }
                    }
                }
            }

            return loXML;
        }
    }
}
