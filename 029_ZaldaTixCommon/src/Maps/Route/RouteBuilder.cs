/*
 * Asks an IRouteService for routes and turns each service result with more than one point into a
 * RouteResult, keeping the service's source label. The overloads that take startDistance and
 * totalDistance also fit each route to a profile span. The private GetFittedRoute projects the
 * coordinates into the matching UTM zone, the public GetFittedRoute trims or extends the start and
 * end there using the shared extender, and the result is projected back. Every CreateAsync catches
 * all exceptions and returns whatever routes it had collected before the failure, possibly none.
 */
using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.Linq;
using System.Threading.Tasks;
using RalteDex.Maps;
using LORDATIX;
using LORDATIX.Geometry;
using LORDATIX.GeoFramework;
using Math = System.Math;

namespace ZaldaTix.Common.Maps.Route
{
    public class RouteBuilder : IRouteBuilder
    {
        private readonly IRouteService _routeService;
        /// <summary>
        /// Used only by the fitting step, to push the first or last point outward along its
        /// segment.
        /// </summary>
        private readonly IRouteExtender _routeExtender;

        public RouteBuilder(IRouteService routeService, IRouteExtender routeExtender)
        {
            _routeService = routeService;
            _routeExtender = routeExtender;
        }

        public async Task<Collection<RouteResult>> CreateAsync(double startLatitude, double startLongitude, double stopLatitude, double stopLongitude)
        {
            Collection<RouteResult> results = new Collection<RouteResult>();

            try
            {
                ReadOnlyCollection<RouteServiceResult> routeResults = await _routeService.CreateAsync(startLatitude, startLongitude, stopLatitude, stopLongitude);
                // Only service results whose Length is greater than one are kept.
                IEnumerable<RouteServiceResult> serviceResults = routeResults.Where(item => item.Length > 1);
                foreach (RouteServiceResult serviceResult in serviceResults)
                {
                    RouteResult result = new RouteResult(serviceResult.Latitudes, serviceResult.Longitudes, serviceResult.Source);
                    results.Add(result);
                }
            }
            catch
            {
                //ignore any exceptions
            }
            

            return results;
        }

        public async Task<Collection<RouteResult>> CreateAsync(double startLatitude, double startLongitude, 
            double stopLatitude, double stopLongitude, double startDistance, double totalDistance)
        {
            Collection<RouteResult> results = new Collection<RouteResult>();

            try
            {
                ReadOnlyCollection<RouteServiceResult> routeResults = await _routeService.CreateAsync(startLatitude, startLongitude, stopLatitude, stopLongitude);
                IEnumerable<RouteServiceResult> serviceResults = routeResults.Where(item => item.Length > 1);
                foreach (RouteServiceResult serviceResult in serviceResults)
                {
                    // Longitudes go in as X and latitudes as Y, which is why the fitted result is
                    // read back as Y for latitudes and X for longitudes.
                    ArrayResult fitResult = GetFittedRoute(serviceResult.Longitudes, serviceResult.Latitudes, startDistance, totalDistance);
                    // A route that cannot be fitted is left out, not returned unfitted.
                    if (fitResult.Result == eConversionResult.Success)
                    {
                        RouteResult result = new RouteResult(fitResult.Y, fitResult.X, serviceResult.Source);
                        results.Add(result);
                    }
                }
            }
            catch
            {
                //ignore any exceptions
            }
            
            return results;
        }

        public async Task<Collection<RouteResult>> CreateAsync(double[] latitudes, double[] longitudes, double startDistance, double totalDistance)
        {
            Collection<RouteResult> results = new Collection<RouteResult>();

            try
            {
                ReadOnlyCollection<RouteServiceResult> routeResults = await _routeService.CreateAsync(latitudes, longitudes);

                IEnumerable<RouteServiceResult> serviceResults = routeResults.Where(item => item.Length > 1);
                foreach (RouteServiceResult serviceResult in serviceResults)
                {
                    ArrayResult fitResult = GetFittedRoute(serviceResult.Longitudes, serviceResult.Latitudes, startDistance, totalDistance);
                    if (fitResult.Result == eConversionResult.Success)
                    {
                        RouteResult result = new RouteResult(fitResult.Y, fitResult.X, serviceResult.Source);
                        results.Add(result);
                    }
                }
            }
            catch
            {
                //ignore any exceptions
            }
            return results;
        }
        /// <summary>
        /// Fitting works in metres. The UTM zone is chosen from the longitudes and the hemisphere
        /// from the latitudes; the points are converted from GRS80, fitted, and converted back.
        /// </summary>
        private ArrayResult GetFittedRoute(double[] longitudes, double[] latitudes, double startDistance, double totalDistance)
        {
            int utmZone = GeoUtils.UTMZoneFromLongitudes(longitudes);
            eHemisphere hemisphere = GeoUtils.HemisphereFromLatitudes(latitudes);

            SpatialReferenceSystem precise = KnownSpatialReferences.GRS80;
            SpatialReferenceSystem utm = KnownSpatialReferences.FromUTMZoneID(utmZone, hemisphere);

            ArrayResult utmResult = Projection.ArrayConversion(longitudes, latitudes, precise, utm);

            ArrayResult fitResult;
            if (utmResult.Result == eConversionResult.Success)
            {
                fitResult = GetFittedRoute(utmResult, startDistance, totalDistance);

                if (fitResult.Result == eConversionResult.Success)
                {
                    // ConvertArray returns only a flag and converts fitResult.X and fitResult.Y in
                    // place. A failed back-conversion replaces the whole fit with ArrayResult(0).
                    bool converted = Projection.ConvertArray(utm, precise, fitResult.X, fitResult.Y);
                    if (!converted)
                    {
                        fitResult = new ArrayResult(0);
                    }
                }
            }
            else
            {
                // ArrayResult(0) takes the place of the route when the forward projection fails.
                fitResult = new ArrayResult(0);
            }

            return fitResult;
        }

        /// <summary>
        /// Extends or trims an unfiltered route as necessary to fit within the profile bounds.
        /// </summary>
        public ArrayResult GetFittedRoute(ArrayResult coordinates, double startDistance, double totalDistance)
        {
            ArrayResult fitResult;
            bool success = false;
            // The capacity allows one added point at each end, the most this method adds.
            System.Collections.Generic.List<double> newX = new System.Collections.Generic.List<double>(coordinates.Length + 2);
            System.Collections.Generic.List<double> newY = new System.Collections.Generic.List<double>(coordinates.Length + 2);
            // pathLength follows the route's length as it changes and is adjusted by arithmetic
            // rather than recomputed.
            double pathLength = GeometryUtils.PathLength(coordinates.X, coordinates.Y);
            double absStartDistance = Math.Abs(startDistance);

            // startDistance places the route's start relative to the profile start. Negative means
            // the route starts late and is extended back; positive means it starts early and is
            // trimmed; within 0.1 of zero the start is kept.
            if (absStartDistance > 0.1)
            {
                //if the route is shorter than the profile, extend the route to match the beginning and end of the profile
                if (startDistance < 0)
                {
                    // A 1000 m route with startDistance -50 gets a new first point 50 m before the
                    // old one, and pathLength becomes 1050.
                    PointD start = _routeExtender.ExtendStart(coordinates.X, coordinates.Y, absStartDistance);

                    if (start.IsValid)
                    {
                        newX.Add(start.X);
                        newY.Add(start.Y);
                        newX.AddRange(coordinates.X);
                        newY.AddRange(coordinates.Y);
                        pathLength += absStartDistance;
                        success = true;
                    }
                }
                //or if the route is longer, trim the start to fit
                else if (startDistance > 0)
                {
                    // Finds the point startDistance along the path, within a 0.1 tolerance,
                    // together with the index of the first vertex after it.
                    PointOnPathInfo pathResult = GeometryUtils.CoordinateOnPath(new ArrayCoordinateSequenceDouble(coordinates.X, coordinates.Y), startDistance, 0.1);
                    PointD start = pathResult.Point;

                    if (start.IsValid)
                    {
                        newX.Add(start.X);
                        newY.Add(start.Y);
                        // When there is no following vertex (NextIndex -1), only the cut point is
                        // kept.
                        if (pathResult.NextIndex != -1)
                        {
                            ArraySegment<double> tempX = new ArraySegment<double>(coordinates.X, pathResult.NextIndex, coordinates.Length - pathResult.NextIndex);
                            newX.AddRange(tempX);
                            ArraySegment<double> tempY = new ArraySegment<double>(coordinates.Y, pathResult.NextIndex, coordinates.Length - pathResult.NextIndex);
                            newY.AddRange(tempY);
                        }

                        // Trimming 200 from a 1000 route leaves pathLength at 800.
                        pathLength -= startDistance;
                        success = true;
                    }
                }
            }
            else
            {
                newX.AddRange(coordinates.X);
                newY.AddRange(coordinates.Y);
                success = true;
            }

            // If the start could not be adjusted, success is false here and the end step is
            // skipped, so ArrayResult(0) is returned.
            if (success && Math.Abs(totalDistance - pathLength) > 0.1)
            {
                //if the route is still too short, extend the end of the route to match the end of the profile
                if (pathLength < totalDistance)
                {
                    // Measured from the already adjusted points. Continuing the example, a 1050
                    // route with totalDistance 1100 is extended by 50 at the end.
                    PointD stop = _routeExtender.ExtendStop(newX, newY, totalDistance - pathLength);

                    // An invalid extension point leaves success true, so the route is returned
                    // with its end unadjusted.
                    if (stop.IsValid)
                    {
                        newX.Add(stop.X);
                        newY.Add(stop.Y);
                        success = true;
                    }
                }
                //otherwise the route is still too long, trim the end to match the end of the profile
                else if (pathLength > totalDistance)
                {
                    ListCoordinateSequenceDouble pointList = new ListCoordinateSequenceDouble(newX, newY);
                    // The cut falls at totalDistance along the already adjusted path. With 800
                    // remaining and totalDistance 700, it falls 700 along it.
                    PointOnPathInfo pathResult = GeometryUtils.CoordinateOnPath(pointList, totalDistance, 0.1);
                    PointD stop = pathResult.Point;

                    if (stop.IsValid)
                    {
                        // Vertices from NextIndex onward are removed, and the cut point takes
                        // their place as the last point.
                        newX.RemoveRange(pathResult.NextIndex, newX.Count - pathResult.NextIndex);
                        newX.Add(stop.X);
                        newY.RemoveRange(pathResult.NextIndex, newY.Count - pathResult.NextIndex);
                        newY.Add(stop.Y);
                        success = true;
                    }
                }
            }

            if (success)
            {
                fitResult = new ArrayResult(newX.ToArray(), newY.ToArray());
            }
            else
            {
                fitResult = new ArrayResult(0);
            }
            return fitResult;
        }
    }
}
