/*
 * Adapts an IRouteService into RouteResult lists and, in the waypoint overload, stretches each
 * returned path with an IRouteExtender. Service results with too few points are dropped. Every
 * exception from the service or the extension is swallowed, so callers always get a collection,
 * possibly empty. Extend projects a path into the UTM zone of its first point, asks the extender
 * for a point before the start and after the end, converts those back to latitude and longitude,
 * and splices them around the original coordinates.
 */
using System;
using System.Collections.ObjectModel;
using System.Linq;
using System.Threading.Tasks;
using LORDATIX.GeoFramework;

namespace LORDATIX.Profiles.Builders
{
    public class RouteBuilder : IRouteBuilder
    {
        private readonly IRouteService _routeService;
        private readonly IRouteExtender _routeExtender;

        public RouteBuilder(IRouteService routeService, IRouteExtender routeExtender)
        {
            _routeService = routeService;
            _routeExtender = routeExtender;
        }

        public async Task<Collection<RouteResult>> CreateAsync(double startLatitude, double startLongitude, double stopLatitude, double stopLongitude)
        {
            Collection<RouteResult> results = new Collection<RouteResult>();

            // Any exception, such as a failed HTTP send or a malformed response, is swallowed, and
            // the routes already added before it are kept.
            try
            {
                // Empty service results are dropped; this overload does no extension.
                foreach (RouteServiceResult result in (await _routeService.CreateAsync(startLatitude, startLongitude, stopLatitude, stopLongitude)).Where(item => item.Length > 0))
                {
                    var item = new RouteResult(result.Latitudes, result.Longitudes, result.Source);
                    results.Add(item);
                }
            }
            catch
            {
                // eat
            }

            return results;
        }

        public async Task<Collection<RouteResult>> CreateAsync(double[] latitudes, double[] longitudes, double startDistance, double totalDistance)
        {
            Collection<RouteResult> results = new Collection<RouteResult>();

            try
            {
                // At least two points are required, because Extend reads the first point for its
                // UTM zone and the extender needs a segment at each end.
                foreach (RouteServiceResult result in (await _routeService.CreateAsync(latitudes, longitudes)).Where(item => item.Length > 1))
                {
                    RouteResult item = Extend(result.Latitudes, result.Longitudes, startDistance, totalDistance, result.Source);

                    // Extend returns null when the array projection fails, and such routes are
                    // skipped.
                    if (item != null)
                    {
                        results.Add(item);
                    }
                }
            }
            catch
            {
                // eat
            }

            return results;
        }

        /// <summary>
        /// Returns null unless the array conversion succeeds. startDistance is added before the
        /// first point, and the end is extended only by the amount the projected path falls short
        /// of totalDistance.
        /// </summary>
        private RouteResult Extend(double[] latitudes, double[] longitudes, double startDistance, double totalDistance, string source)
        {
            RouteResult result = null;

            // Both extensions stay NaN points unless the extender is called for them.
            PointD startExtension = new PointD(double.NaN, double.NaN);
            PointD endExtension = new PointD(double.NaN, double.NaN);

            SpatialReferenceSystem systemLatLon = KnownSpatialReferences.GRS80;
            // The zone is chosen from the first point only, so the whole path is projected into
            // that one zone.
            SpatialReferenceSystem systemUtm = KnownSpatialReferences.UtmZoneFromLatLong(latitudes[0], longitudes[0]);
            // Longitudes go in as X and latitudes as Y, matching the X and Y arrays handed to the
            // extender.
            var converted = Projection.ArrayConversion(longitudes, latitudes, systemLatLon, systemUtm);
            if (converted.Result == eConversionResult.Success)
            {
                //start extension
                if (startDistance > 0.0)
                {
                    startExtension = _routeExtender.ExtendStart(converted.X, converted.Y, startDistance);
                }

                //measure what we should use to extend the end
                double routeLength = Geometry.PathLength(converted.X, converted.Y);
                if (routeLength < totalDistance)
                {
                    endExtension = _routeExtender.ExtendStop(converted.X, converted.Y, totalDistance - routeLength);
                }

                //return a new route
                int totalLength = converted.Length + (startExtension.IsValid ? 1 : 0) + (endExtension.IsValid ? 1 : 0);
                double[] newLatitudes = new double[totalLength];
                double[] newLongitudes = new double[totalLength];
                int index = 0;
                //first extension
                if (startExtension.IsValid)
                {
                    var convertedStart = Projection.ScalarConversion(startExtension.X, startExtension.Y, systemUtm, systemLatLon);
                    if (convertedStart.Result == eConversionResult.Success)
                    {
                        startExtension = new PointD(convertedStart.X, convertedStart.Y);
                    }
                    newLatitudes[index] = startExtension.Y;
                    newLongitudes[index] = startExtension.X;
                    index++;
                }

                // The original latitude and longitude values are copied, not the projected ones,
                // placed after the start slot when one was used.
                System.Array.Copy(latitudes, 0, newLatitudes, index, latitudes.Length);
                System.Array.Copy(longitudes, 0, newLongitudes, index, longitudes.Length);

                //last extension
                if (endExtension.IsValid)
                {
                    var convertedEnd = Projection.ScalarConversion(endExtension.X, endExtension.Y, systemUtm, systemLatLon);
                    if (convertedEnd.Result == eConversionResult.Success)
                    {
                        endExtension = new PointD(convertedEnd.X, convertedEnd.Y);
                    }
                    // Moves index past the copied route to the final slot.
                    index += latitudes.Length;
                    newLatitudes[index] = endExtension.Y;
                    newLongitudes[index] = endExtension.X;
                }

                result = new RouteResult(newLatitudes, newLongitudes, source);
            }

            return result;
        }
    }
}
