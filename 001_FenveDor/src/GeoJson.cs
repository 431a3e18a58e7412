using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using Newtonsoft.Json.Linq;
using UnitsLib;

namespace FenveDor
{
    public class GeoJson
    {
        #region Properties
        private JObject _geoJson;
        internal RouteMethod RouteSource { get; private set; }
        public string Route { get; private set; } = "";                                 // get the Route Name (IE. US377, US281, R3055, R1204, etc)
        private string _path = "";
        private List<LatLonDfo[]> _dfos;
        #endregion

        public GeoJson(string path, string route)
        {
            try
            {
                _path = path;
                _dfos = ReadTxGeojson(path, route);                                  // checking to see if the route is the TxDOT Route List
                Route = route;
                RouteSource = RouteMethod.User;
            }
            catch
            {
                // Invalid File - ignore and continue GPS calculation
            }
        }

        /// <summary>
        /// Converts a Latitude Longitude Point to a distance from origin based on the file specified. 
        /// If the file supports route switching, it'll set the internal route name appropriately.
        /// </summary>
        /// <param name="g">A GPSPoint to convert.</param>
        /// <returns>The distance from origin for the closest route point.</returns>
        public double LatLonToDFO(GPSPoint g, GPSPoint[] raw, GPSPoint begin, GPSPoint end)
        {
            if (_dfos == null || _dfos.Count < 1)
                return 0;

            int index, tableIndex; 
            double delta;
            while (true)
            {
                index = 0;                                                          // Find Closest Lat Lon point
                tableIndex = 0;                                                     // Note: If the point lies in the midpoint between two LatLon points
                delta = double.MaxValue;                                            // it will chose the first (lower) one.

                for (int i = 0; i < _dfos.Count; ++i)
                {
                    for (int j = 0; j < _dfos[i].Length; ++j)
                    {
                        double dist = GpsUtilities.DistanceHaversineFeet(g.LatiudeDecimalDegrees, g.LongitudeDecimalDegrees, _dfos[i][j].Latitude, _dfos[i][j].Longitude, 0);
                        if (dist < delta)
                        {
                            delta = dist;
                            index = j;
                            tableIndex = i;
                        }
                    }
                }

                if (RouteSource == RouteMethod.User && delta > Conversions.MILES_TO_FEET)        // If the closest point is naively more than a mile away
                {                                                                                   // we probably need to look for another route name. 
                    string newRoute = FindTxGeoJsonRoute(g);                                    // find the new name
                    if (!string.IsNullOrEmpty(newRoute))                                     
                    {
                        Route = newRoute;                                                           // set the new names
                        RouteSource = RouteMethod.Search;
                        _dfos = ReadTxGeojson(_path, Route);                                        // load the DFO points in the new route
                    }
                    else                                                                            // if the searched comes back null
                        break;                                                                      // just use the first naive search. 
                }
                else
                    break;
            }

            int firstIndex = (index > 0) ? index : Math.Min(1, _dfos[tableIndex].Length - 1);  // set the index to the first element if it's 0
                                                                                                // do some math to get the closest lat/lon point to the given horizontal angle
            int firstGps = Math.Max(firstIndex - 1, 0);                                         // Find the first bearing using the distance between this and the last GPS point  
            double routeAngle = GpsUtilities.BearingRad(_dfos[tableIndex][firstGps].Latitude, _dfos[tableIndex][firstGps].Longitude, _dfos[tableIndex][firstIndex].Latitude, _dfos[tableIndex][firstIndex].Longitude);
            double lineAngle = GpsUtilities.BearingRad(_dfos[tableIndex][index].Latitude, _dfos[tableIndex][index].Longitude, g.LatiudeDecimalDegrees, g.LongitudeDecimalDegrees);

            double routeAngleDegrees = GpsUtilities.RadiansToDegrees(routeAngle);
            double test = Math.Abs(GpsUtilities.RadiansToDegrees(lineAngle) - routeAngleDegrees);    //calculate the difference - but we don't use this for now.

            double dfoMiles = _dfos[tableIndex][index].Dfo;
            return UnitConverter.Convert(dfoMiles, LengthUnits.Miles, LengthUnits.Feet);
        }
        private string FindTxGeoJsonRoute(GPSPoint g)
        {
            string retval = "";
            double distance = double.MaxValue;

            if (_geoJson == null)                                           // lazily read the file first
                using (StreamReader r = new StreamReader(_path))
                    _geoJson = JObject.Parse(r.ReadToEnd());

            if (_geoJson != null)
                foreach (var feature in _geoJson["features"])               // loop through every feature in the file
                    if (feature != null)
                    {
                        var rt = feature["properties"]["ROUTE"];           // get the keys
                        var bd = feature["properties"]["BDFO"];
                        var ed = feature["properties"]["EDFO"];

                        //compatibility with texas data. 
                        if (bd==null)
                            bd = feature["properties"]["FDDO"];

                        if (ed==null)  
                            ed = feature["properties"]["TDFO"];

                        double begin = double.Parse(bd.ToString());
                        double end = double.Parse(ed.ToString());

                        JArray array = (JArray)feature["geometry"]["coordinates"];

                        if (array != null && array.Count > 0)                                   // search the routes gps points for the closest one to our location
                        {
                            double lat = 0, lon = 0;                                            // Get the route's heading angle:                           
                            List<Tuple<double, double>> route_head = new List<Tuple<double, double>>();
                            
                            for(int i=0;i<array.Count;i++)                                      // Load parsed doubles into the route list                      
                            {                                                                    
                                Double.TryParse(array[i][1].ToString(), out lat);
                                Double.TryParse(array[i][0].ToString(), out lon);
                                route_head.Add(new Tuple<double, double>(lat, lon));
                            }                                                                   

                            GpsUtilities.Midpoint(GpsUtilities.DegreesToRadians(route_head.First().Item1), GpsUtilities.DegreesToRadians(route_head.First().Item2),   // Get the midpoint between the start and end of the route
                                                    GpsUtilities.DegreesToRadians(route_head.Last().Item1), GpsUtilities.DegreesToRadians(route_head.Last().Item2),
                                                    out lat, out lon);
                                                                        
                            lat = GpsUtilities.RadiansToDegrees(lat);
                            lon = GpsUtilities.RadiansToDegrees(lon);

                            double curr_distance = GpsUtilities.DistanceHaversineFeet(g.LatiudeDecimalDegrees, g.LongitudeDecimalDegrees, lat, lon);
                            if (curr_distance < distance)
                            {
                                distance = curr_distance;
                                if (rt != null)
                                    retval = rt.ToString().Replace(" ", "");                        // remove any spaces from the route
                            }
                        }
                    }
            return retval;
        }
        private List<LatLonDfo[]> ReadTxGeojson(string JsonPath, string Route)
        {
            var ret = new List<LatLonDfo[]>();
            if (_geoJson == null)                                           // lazily read the file first
                using (StreamReader r = new StreamReader(JsonPath))
                    _geoJson = JObject.Parse(r.ReadToEnd());

            if (_geoJson != null)
            {
                foreach (var feature in _geoJson["features"])               // loop through every feature in the file
                {
                    if (feature != null)
                    {
                        var prop = feature["properties"];        // get the route keys
                        var route = prop["ROUTE"];
                        if (route == null)
                            route = prop["HWY"];
                        if (route == null)
                            route = prop["ROUTE_ID"];
                        if (route != null && route.ToString().Replace(" ", "") == Route)
                        {
                            var bd = feature["properties"]["BDFO"];     // get the distance keys
                            var ed = feature["properties"]["EDFO"];
                            bd = bd == null ? feature["properties"]["FDDO"] : bd;          // compatibility with texas
                            ed = ed == null ? feature["properties"]["TDFO"] : ed; 

                            double begin = double.Parse(bd.ToString());
                            double difference = double.Parse(ed.ToString()) - begin;

                            JArray array = (JArray)feature["geometry"]["coordinates"];     // try to get coordinates
                            if (array != null && array.Count > 0)
                            {
                                //first coordinate 
                                double lat = 0, lon = 0, distance = 0;
                                List<LatLonDfo> latlon = new List<LatLonDfo>();
                                double.TryParse(array[0][1].ToString(), out lat);
                                double.TryParse(array[0][0].ToString(), out lon);
                                latlon.Add(new LatLonDfo() { Latitude = lat, Longitude = lon, Dfo = 0 });
                                for (int i = 1; i < array.Count; i++)
                                {
                                    if (array[i].Count() == 2)
                                    {
                                        if (double.TryParse(array[i][1].ToString(), out lat) && double.TryParse(array[i][0].ToString(), out lon))
                                        {
                                            double.TryParse(array[i][1].ToString(), out lat);
                                            double.TryParse(array[i][0].ToString(), out lon);
                                            LatLonDfo prev = latlon.Last(); //get last entry
                                            double dfo = GpsUtilities.DistanceHaversineFeet(lat, lon, prev.Latitude, prev.Longitude) / Conversions.MILES_TO_FEET;
                                            distance += dfo;
                                            latlon.Add(new LatLonDfo() {
                                                Latitude = lat,
                                                Longitude = lon, 
                                                Dfo = dfo});
                                        }
                                        else
                                        {
                                            Console.WriteLine("BAD PARSE");
                                        }
                                    }
                                }

                    
                                // assume some linear distribution to calculate a DFO for this Lat/Lon point
                                //fix distances with new linear scale; a route whose points all coincide stays at its begin
                                double downscale = distance > 0 ? distance / difference : 1;
                                double progress = 0;
                                LatLonDfo[] arr = latlon.ToArray();
                                for (int i = 0; i < arr.Length; i++)
                                {
                                    progress += latlon[i].Dfo / downscale;
                                    arr[i].Dfo = begin + progress;
                                }

                                ret.Add(arr);
                            }
                        }
                    }
                }
            }
            return ret;
        }
    }
}
