/*
 * Polyline geometry helpers for paths held as parallel X and Y arrays, integer point lists or
 * coordinate sequences. CoordinateOnPath walks segment lengths to place a point a given distance
 * along a path. ClosestPointOnSegment projects a point onto one segment, and ClosestSegmentToPoint
 * runs it over every segment; CreateSubPath combines two such scans to cut out the stretch between
 * two points. UpsamplePath uses PathLength, LineLength and CoordinateOnSegment to insert evenly
 * spaced points. The two sequence classes adapt lists or point arrays for the sequence overload of
 * CoordinateOnPath, whose result is a PointOnPathInfo.
 */
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Linq;
using LORDATIX.Geometry;

namespace LORDATIX.Geometry
{
    public static class GeometryUtils
    {
        /// <summary>
        /// Compute the interpolated coordinates of the point <paramref name="afDistance"/> units from point 1.
        /// </summary>
        /// <param name="afX1"></param>
        /// <param name="afY1"></param>
        /// <param name="afX2"></param>
        /// <param name="afY2"></param>
        /// <param name="afDistance"></param>
        /// <param name="afTolerance"></param>
        /// <returns></returns>
        private static PointD CoordinateOnSegment(double afX1, double afY1, double afX2, double afY2, double afDistance, double afTolerance)
        {
            var ret = new PointD();
            // A zero distance returns the start point directly, without checking the segment's
            // length.
            if (afDistance == 0)
            {
                return new PointD(afX1, afY1);
            }
            else
            {
                // Compute the length of the segment
                var lineLength = LineLength(afX1, afY1, afX2, afY2);
                // A segment no longer than afTolerance, or a distance past the segment's end,
                // gives a NaN point; a negative distance passes this test and extrapolates back
                // beyond the start.
                if ((lineLength > afTolerance) && (afDistance <= lineLength))
                {
                    // Interpolate between the coordinates
                    var ratio = afDistance / lineLength;
                    // Linear interpolation by ratio: for (0,0) to (10,0) and distance 4 the ratio
                    // is 0.4, so the point is (4,0).
                    ret.X = afX1 * (1.0f - ratio) + afX2 * ratio;
                    ret.Y = afY1 * (1.0f - ratio) + afY2 * ratio;
                    return ret;
                }
                else
                {
                    // NaN coordinates mean that no point lies at this distance on the segment.
                    return new PointD(double.NaN, double.NaN);
                }
            }
        }
        /// <summary>
        /// Compute the coordinates, which are a given distance along an open path, where point 0 is the head of the path.
        /// </summary>
        /// <param name="afX">Array of x-coordinates of the individual points in the path.</param>
        /// <param name="afY">Array of y-coordinates of the individual points in the path.</param>
        /// <param name="afDistance">Distance along the path, where point 0 is the start of the path.</param>
        /// <param name="afTolerance">Extension of the path if the last segment is to short.</param>
        /// <returns></returns>
        public static System.Drawing.PointF CoordinateOnPath(float[] afX, float[] afY, double afDistance, double afTolerance)
        {
            System.Drawing.PointF ret = new System.Drawing.PointF();
            // At distance zero an empty array leaves the default PointF (0,0) as the result.
            if (afDistance == 0)
            {
                if ((afX.Length != 0) && (afY.Length != 0))
                {
                    ret = new System.Drawing.PointF(afX[0], afY[0]);
                }
            }
            else
            {
                bool InLastSegment = false;

                // Each whole segment passed is subtracted, so DistanceToGo is always measured from
                // the start of the current segment.
                double DistanceToGo = afDistance;
                for (int SegmentI = 1; SegmentI < afX.Length; SegmentI++)
                {
                    // Calculate the length of the segment
                    float lineLength = LineLength(afX[SegmentI - 1], afY[SegmentI - 1], afX[SegmentI], afY[SegmentI]);
                    // Have we reached the segment?
                    if (DistanceToGo <= lineLength)
                    {
                        // Interpolate the point along the segment
                        double Ratio = DistanceToGo / lineLength;
                        ret.X = (float)(afX[SegmentI - 1] * (1.0 - Ratio) + afX[SegmentI] * Ratio);
                        ret.Y = (float)(afY[SegmentI - 1] * (1.0 - Ratio) + afY[SegmentI] * Ratio);
                        InLastSegment = true;
                        break;
                    }
                    else
                    {
                        DistanceToGo -= lineLength;
                    }
                }
                // The distance ran past the last vertex. An overshoot no larger than afTolerance
                // snaps to the last point; anything further gives NaN.
                if (!InLastSegment)
                {
                    if (DistanceToGo > afTolerance)
                    {
                        ret = new System.Drawing.PointF(float.NaN, float.NaN);
                    }
                    else
                    {
                        ret = new System.Drawing.PointF(afX[afX.Length - 1], afY[afY.Length - 1]);
                    }
                }
            }
            return ret;
        }
        /// <summary>
        /// Integer-point overload that also reports the vertices around the point and the heading
        /// of its segment.
        /// </summary>
        public static PointOnPathInfo CoordinateOnPath(IReadOnlyList<System.Drawing.Point> aoPath, double afDistance, double afTolerance)
        {
            PointD ret = new PointD();
            if (afDistance == 0)
            {
                // An empty path has no point to return, so every field is invalid: -1 indexes and
                // a NaN point and angle.
                if (aoPath.Count == 0)
                {
                    return new PointOnPathInfo
                    {
                        PreviousIndex = -1,
                        Point = new PointD(double.NaN, double.NaN),
                        NextIndex = -1,
                        Angle = double.NaN
                    };
                }

                // The angle comes from the first segment, so this branch reads aoPath[1] and
                // expects at least two points; PreviousIndex -1 means no vertex lies behind the
                // start.
                return new PointOnPathInfo
                {
                    PreviousIndex = -1,
                    Point = new PointD(aoPath[0].X, aoPath[0].Y),
                    NextIndex = 1,
                    Angle = Math.Atan2(aoPath[1].Y - aoPath[0].Y, aoPath[1].X - aoPath[0].X)
                };
            }
            else
            {
                double DistanceToGo = afDistance;
                // The same length walk as the float overload. On success, PreviousIndex and
                // NextIndex are the two ends of the segment that holds the point.
                for (int SegmentI = 1; SegmentI < aoPath.Count; SegmentI++)
                {
                    // Calculate the length of the segment
                    var lineLength = LineLength(
                        aoPath[SegmentI - 1].X,
                        aoPath[SegmentI - 1].Y,
                        aoPath[SegmentI].X,
                        aoPath[SegmentI].Y);

                    // Have we reached the segment?
                    if (DistanceToGo <= lineLength)
                    {
                        // Interpolate the point along the segment
                        var ratio = DistanceToGo / lineLength;
                        ret.X = aoPath[SegmentI - 1].X * (1.0f - ratio) + aoPath[SegmentI].X * ratio;
                        ret.Y = aoPath[SegmentI - 1].Y * (1.0f - ratio) + aoPath[SegmentI].Y * ratio;

                        // Angle is the segment's direction in radians from Math.Atan2, measured
                        // from the +X axis toward +Y.
                        return new PointOnPathInfo
                        {
                            PreviousIndex = SegmentI - 1,
                            Point = ret,
                            NextIndex = SegmentI,
                            Angle = Math.Atan2(aoPath[SegmentI].Y - aoPath[SegmentI - 1].Y, aoPath[SegmentI].X - aoPath[SegmentI - 1].X)
                        };
                    }
                    else
                    {
                        DistanceToGo -= lineLength;
                    }
                }
                // Overshoot is handled as in the float overload: within tolerance the last vertex
                // is returned with NextIndex -1 and the final segment's angle.
                if (DistanceToGo > afTolerance)
                {
                    return new PointOnPathInfo
                    {
                        PreviousIndex = -1,
                        Point = new PointD(double.NaN, double.NaN),
                        NextIndex = -1,
                        Angle = double.NaN
                    };
                }
                else
                {
                    var lastIndex = aoPath.Count - 1;

                    // For a one-point path lastIndex is 0, so PreviousIndex becomes -1 and the
                    // angle is NaN.
                    return new PointOnPathInfo
                    {
                        PreviousIndex = lastIndex - 1,
                        Point = new PointD(aoPath[lastIndex].X, aoPath[lastIndex].Y),
                        NextIndex = -1,
                        Angle = lastIndex == 0 ? double.NaN : Math.Atan2(aoPath[lastIndex].Y - aoPath[lastIndex - 1].Y, aoPath[lastIndex].X - aoPath[lastIndex - 1].X)
                    };
                }
            }
        }

        /// <summary>
        /// Sequence overload that checks for null and single-point input itself before walking the
        /// path.
        /// </summary>
        public static PointOnPathInfo CoordinateOnPath(I2DCoordinateSequenceDouble aoPath, double afDistance, double afTolerance)
        {
            var info = new PointOnPathInfo();

            // Null or empty sequences fall through to the all-invalid result at the end.
            if (aoPath != null && aoPath.Length > 0)
            {
                if (afDistance == 0)
                {
                    info.PreviousIndex = -1;
                    info.Point = new PointD(aoPath.GetX(0), aoPath.GetY(0));

                    // A single point has no segment to give a direction, so the angle is NaN and
                    // there is no next vertex.
                    if (aoPath.Length == 1)
                    {
                        info.Angle = double.NaN;
                        info.NextIndex = -1;
                    }
                    else
                    {
                        var previousX = aoPath.GetX(0);
                        var previousY = aoPath.GetY(0);
                        var currentX = aoPath.GetX(1);
                        var currentY = aoPath.GetY(1);
                        info.Angle = Math.Atan2(currentY - previousY, currentX - previousX);
                        info.NextIndex = 1;
                    }

                    return info;
                }

                // The previous vertex is kept in locals, so each coordinate is read from the
                // sequence once per step.
                double distanceToGo = afDistance;
                var previousX1 = aoPath.GetX(0);
                var previousY1 = aoPath.GetY(0);

                var ret = new PointD();
                // Unlike the other overloads, segment lengths stay in double precision here
                // through LineLengthDouble.
                for (int segmentI = 1; segmentI < aoPath.Length; segmentI++)
                {
                    var currentX1 = aoPath.GetX(segmentI);
                    var currentY1 = aoPath.GetY(segmentI);

                    // Calculate the length of the segment
                    var lineLength = LineLengthDouble(previousX1, previousY1, currentX1, currentY1);

                    // Have we reached the segment?
                    if (distanceToGo <= lineLength)
                    {
                        // Interpolate the point along the segment
                        var ratio = distanceToGo / lineLength;
                        ret.X = previousX1 * (1.0f - ratio) + currentX1 * ratio;
                        ret.Y = previousY1 * (1.0f - ratio) + currentY1 * ratio;

                        info.PreviousIndex = segmentI - 1;
                        info.Point = ret;
                        info.NextIndex = segmentI;
                        info.Angle = Math.Atan2(currentY1 - previousY1, currentX1 - previousX1);

                        return info;
                    }

                    // Move on: subtract the whole segment and make its end vertex the start of the
                    // next one.
                    distanceToGo -= lineLength;
                    previousX1 = currentX1;
                    previousY1 = currentY1;
                }

                if (distanceToGo > afTolerance)
                {
                    info.PreviousIndex = -1;
                    info.Point = new PointD(double.NaN, double.NaN);
                    info.NextIndex = -1;
                    info.Angle = double.NaN;
                }
                else
                {
                    // Math.Max keeps the index at 0 for a one-point path, where the angle is then
                    // NaN and PreviousIndex is -1.
                    previousX1 = aoPath.GetX(Math.Max(aoPath.Length - 2, 0));
                    previousY1 = aoPath.GetY(Math.Max(aoPath.Length - 2, 0));
                    var x = aoPath.GetX(aoPath.Length - 1);
                    var y = aoPath.GetY(aoPath.Length - 1);
                    info.PreviousIndex = aoPath.Length - 2;
                    info.Point = new PointD(x, y);
                    info.NextIndex = -1;
                    info.Angle = aoPath.Length == 1 ? double.NaN : Math.Atan2(y - previousY1, x - previousX1);
                }
            }
            else
            {
                info.PreviousIndex = -1;
                info.Point = new PointD(double.NaN, double.NaN);
                info.NextIndex = -1;
                info.Angle = double.NaN;
            }

            return info;
        }

        public static double DistanceOnPath(double[] afPathX, double[] afPathY, double afPointX, double afPointY)
        {
            // The result is the distance along the path to where the point projects onto the first
            // segment that spans that projection; if no segment does, it is the whole path length.
            double ret = 0.0f;
            PointD testPoint = new PointD(afPointX, afPointY);
            for (int SegmentI = 1; SegmentI < afPathX.Length; SegmentI++)
            {
                // This algorithm is based on the following:
                // http://stackoverflow.com/questions/3120357/get-closest-point-to-a-line
                // http://stackoverflow.com/a/1501725

                PointD vA = new PointD(afPathX[SegmentI - 1], afPathY[SegmentI - 1]);
                PointD vB = new PointD(afPathX[SegmentI], afPathY[SegmentI]);
                Vector2d vAtoB = vB - vA;
                Vector2d vAtoP = testPoint - vA;
                double dot = Vector2d.Dot(vAtoP, vAtoB);  
                double len = Vector2d.Dot(vAtoB, vAtoB);

                // dot/len is the projection parameter, and the test keeps it within 0..1 on a
                // segment of non-zero length. Example: for path (0,0),(10,0),(10,10) and point
                // (12,5), the first segment gives dot 120 over len 100, so its full 10 is added;
                // the second gives ratio 0.5 and adds 5, for a total of 15.
                if (dot >= 0 && len >= dot && len > 0)
                {
                    // It just so conveniently looked like an intersection, so let's just use that
                    // to save us some trigonometry... the wonders of vectors!!
                    double ratio = dot / len;
                    ret += (ratio * vAtoB).Length();
                    // The first segment that qualifies ends the walk, even if a later segment lies
                    // closer to the point.
                    break;
                }

                // Only add the length of the portion of the segment we traversed if we haven't found
                // the end point.
                ret += vAtoB.Length();
            }

            return ret;
        }

        public static ClosestSegmentStats ClosestSegmentToPoint(double afPointX, double afPointY, double[] afSegmentX, double[] afSegmentY, bool abWraparound)
        {
            ClosestSegmentStats ret;
            double minDist = double.MaxValue;
            double Distance = double.MaxValue;
            ret = new ClosestSegmentStats();
            // With wraparound, the closing segment from the last point back to point 0 is
            // included: four points give segments 0-1, 1-2, 2-3 and 3-0, and without wraparound
            // only the first three.
            int MaxIndex = abWraparound ? afSegmentX.Length - 1 : afSegmentX.Length - 2;  // One pair of points preceeds each segment
            for (int i = 0; i <= MaxIndex; i++)
            {
                int startIndex = i;
                int EndIndex;
                if (abWraparound && (i == MaxIndex))
                {
                    EndIndex = 0;
                }
                else
                {
                    EndIndex = i + 1;
                }
                var stats = GeometryUtils.ClosestPointOnSegment(
                    afPointX,
                    afPointY,
                    afSegmentX[startIndex],
                    afSegmentY[startIndex],
                    afSegmentX[EndIndex],
                    afSegmentY[EndIndex]);
                Distance = stats.Distance;
                // Strict less-than keeps the earliest segment when two are equally close.
                if (Distance < minDist)
                {
                    minDist = Distance;
                    ret.ClosestPointStats = stats;
                    ret.StartIndex = startIndex;
                    ret.StopIndex = EndIndex;
                }
            }

            // Distance from the chosen segment's start vertex to the foot point, computed in
            // double and returned as float by LineLength.
            ret.IntersectionDistanceFromStart = LineLength(
                afSegmentX[ret.StartIndex],
                afSegmentY[ret.StartIndex],
                ret.ClosestPointStats.Intersection.X,
                ret.ClosestPointStats.Intersection.Y);

            return ret;
        }

        public static int ClosestSegmentToPoint2(PointD aoTestPoint, double[] afPathX, double[] afPathY)
        {
            // Returns the start index of the segment whose interior perpendicular foot lies
            // nearest the point, or -1 if no segment has such a foot.
            int minIndex = -1;
            double minDist = double.MaxValue;

            for (int i = 0; i <= afPathX.Length - 2; i++)
            {
                // http://stackoverflow.com/questions/3120357/get-closest-point-to-a-line
                // http://stackoverflow.com/a/1501725
                // http://stackoverflow.com/questions/10983872/distance-from-a-point-to-a-polygon
                var vA = new PointD(afPathX[i], afPathY[i]);
                var vB = new PointD(afPathX[i + 1], afPathY[i + 1]);
                var vAtoB = vB - vA;
                var vAtoP = aoTestPoint - vA;
                var dot = Vector2d.Dot(vAtoP, vAtoB);  //see Vector2.Dot
                var len = Vector2d.Dot(vAtoB, vAtoB);  //see Vector2.Dot

                // Both tests are strict, so segments where the projection lands on or beyond an
                // endpoint are skipped, and so are zero-length segments, where dot is 0. Example:
                // segment (0,0)-(10,0) and point (4,3) give dot 40 and len 100, a foot at (4,0)
                // and distance 3.
                if (dot > 0 && len > dot)
                {
                    var intersection = vA + (dot / len) * vAtoB;
                    var dist = (intersection - aoTestPoint).Length(); // aoTestPoint cannot be a ref parameter so intersection has to be the reference for the distance.

                    if (dist < minDist)
                    {
                        minDist = dist;
                        minIndex = i;
                    }
                }
            }

            return minIndex;
        }

        public static int ClosestSegmentToPoint2(PointD aoTestPoint, IList<double> aPathX, IList<double> aPathY)
        {
            // The same scan as the array overload, over IList coordinates.
            var minIndex = -1;
            var minDist = double.MaxValue;

            for (var i = 0; i <= aPathX.Count - 2; i++)
            {
                // http://stackoverflow.com/questions/3120357/get-closest-point-to-a-line
                // http://stackoverflow.com/a/1501725
                // http://stackoverflow.com/questions/10983872/distance-from-a-point-to-a-polygon
                var vA = new PointD(aPathX[i], aPathY[i]);
                var vB = new PointD(aPathX[i + 1], aPathY[i + 1]);
                var vAtoB = vB - vA;
                var vAtoP = aoTestPoint - vA;
                var dot = Vector2d.Dot(vAtoP, vAtoB);  //see Vector2.Dot
                var len = Vector2d.Dot(vAtoB, vAtoB);  //see Vector2.Dot

                if (dot > 0 && len > dot)
                {
                    var intersection = vA + (dot / len) * vAtoB;
                    var dist = (intersection - aoTestPoint).Length(); // aoTestPoint cannot be a ref parameter so intersection has to be the reference for the distance.

                    if (dist < minDist)
                    {
                        minDist = dist;
                        minIndex = i;
                    }
                }
            }

            return minIndex;
        }

        public static ClosestSegmentStats ClosestSegmentToPoint(double afPointX, double afPointY, IList<System.Drawing.Point> aoPath, bool abWraparound)
        {
            ClosestSegmentStats ret;

            double minDist = double.MaxValue;
            double Distance = double.MaxValue;
            ret = new ClosestSegmentStats();
            // The same segment list and tie rule as the array overload, using integer vertex
            // coordinates.
            int MaxIndex = abWraparound ? aoPath.Count - 1 : aoPath.Count - 2;  // One pair of points preceeds each segment
            for (int i = 0; i <= MaxIndex; i++)
            {
                int startIndex = i;
                int EndIndex;
                if (abWraparound && (i == MaxIndex))
                {
                    EndIndex = 0;
                }
                else
                {
                    EndIndex = i + 1;
                }
                var stats = GeometryUtils.ClosestPointOnSegment(
                    afPointX,
                    afPointY,
                    aoPath[startIndex].X,
                    aoPath[startIndex].Y,
                    aoPath[EndIndex].X,
                    aoPath[EndIndex].Y);
                Distance = stats.Distance;
                if (Distance < minDist)
                {
                    minDist = Distance;
                    ret.ClosestPointStats = stats;
                    ret.StartIndex = startIndex;
                    ret.StopIndex = EndIndex;
                }
            }

            ret.IntersectionDistanceFromStart = LineLength(aoPath[ret.StartIndex].X, aoPath[ret.StartIndex].Y, ret.ClosestPointStats.Intersection.X, ret.ClosestPointStats.Intersection.Y);

            return ret;
        }

        /// <summary>
        /// Gets the closest point on the given segment using the endpoints to define the segment and looking for an intersection from a line perpendicular from the point.
        /// </summary>
        /// <param name="afPointX"></param>
        /// <param name="afPointY"></param>
        /// <param name="afSegmentStartX"></param>
        /// <param name="afSegmentStartY"></param>
        /// <param name="afSegmentStopX"></param>
        /// <param name="afSegmentStopY"></param>
        public static ClosestPointOnSegmentStats ClosestPointOnSegment(double afPointX, double afPointY, double afSegmentStartX, double afSegmentStartY, double afSegmentStopX, double afSegmentStopY)
        {
            PointD testPoint = new PointD(afPointX, afPointY);
            PointD v = new PointD(afSegmentStartX, afSegmentStartY);
            PointD w = new PointD(afSegmentStopX, afSegmentStopY);
            var vw = w - v;
            var pv = testPoint - v;
            // pww is the point's projection onto the segment direction, not yet divided by the
            // squared length.
            var pww = Vector2d.Dot(pv, vw);

            ClosestPointOnSegmentStats ret;
            ret = new ClosestPointOnSegmentStats();
            // A projection at or before the start clamps to v. This also covers a zero-length
            // segment, where pww is 0. Example: segment (0,0)-(10,0) and point (-2,1) give pww
            // -20, so the result is (0,0) at distance sqrt(5).
            if (pww <= 0)
            {
                ret.Intersection = v;
                ret.Distance = pv.Length();
                return ret;
            }

            var vww = Vector2d.Dot(vw, vw);
            // A projection at or past the end clamps to w.
            if (vww <= pww)
            {
                ret.Intersection = w;
                ret.Distance = (testPoint - w).Length();
                return ret;
            }

            // Interior case: for point (4,3) on the same segment, a ratio of 40/100 puts the foot
            // at (4,0), at distance 3.
            var ratio = pww / vww;
            ret.Intersection = v + ratio * vw;
            ret.Distance = (testPoint - ret.Intersection).Length();
            return ret;
        }

        /// <summary>
        /// Computes in double but returns float, so lengths carry float precision; LineLengthDouble
        /// keeps the double.
        /// </summary>
        public static float LineLength(float afX0, float afY0, float afX1, float afY1)
        {
            double dx = afX1 - afX0;
            double dy = afY1 - afY0;
            return (float)Math.Sqrt(dx * dx + dy * dy);
        }

        public static float LineLength(PointD aoPoint1, PointD aoPoint2)
        {
            double dx = aoPoint2.X - aoPoint1.X;
            double dy = aoPoint2.Y - aoPoint1.Y;
            return (float)Math.Sqrt(dx * dx + dy * dy);
        }

        public static float LineLength(double afX0, double afY0, double afX1, double afY1)
        {
            double dx = afX1 - afX0;
            double dy = afY1 - afY0;
            return (float)Math.Sqrt(dx * dx + dy * dy);
        }

        public static double LineLengthDouble(double afX0, double afY0, double afX1, double afY1)
        {
            double dx = afX1 - afX0;
            double dy = afY1 - afY0;
            return Math.Sqrt(dx * dx + dy * dy);
        }

        /// <summary>
        /// Sum of segment lengths; fewer than two points give 0. The Y array is read in step with X
        /// up to the X length.
        /// </summary>
        public static double PathLength(double[] afPathX, double[] afPathY)
        {
            double ret;
            ret = 0;
            if (afPathX.Length > 1)
            {
                for (int i = 0; i <= (afPathX.Length - 2); i++)
                {
                    double dx = afPathX[i + 1] - afPathX[i];
                    double dy = afPathY[i + 1] - afPathY[i];
                    ret += Math.Sqrt(dx * dx + dy * dy);
                }
            }
            return ret;
        }

        public static double PathLength(System.Drawing.Point[] aoPath)
        {
            double ret;
            ret = 0;
            if (aoPath.Length > 1)
            {
                for (int i = 0; i <= (aoPath.Length - 2); i++)
                {
                    double dx = aoPath[i + 1].X - aoPath[i].X;
                    double dy = aoPath[i + 1].Y - aoPath[i].Y;
                    ret += Math.Sqrt(dx * dx + dy * dy);
                }
            }
            return ret;
        }

        public static double PathLength(PointD[] aoPath)
        {
            double ret;
            ret = 0;
            if (aoPath.Length > 1)
            {
                for (int i = 0; i <= (aoPath.Length - 2); i++)
                {
                    double dx = aoPath[i + 1].X - aoPath[i].X;
                    double dy = aoPath[i + 1].Y - aoPath[i].Y;
                    ret += Math.Sqrt(dx * dx + dy * dy);
                }
            }
            return ret;
        }

        /// <summary>
        /// Sums only the segments between the two indexes: start 1 and stop 3 add segments 1-2 and
        /// 2-3, and a stop at or before the start gives 0.
        /// </summary>
        public static double PathLength(System.Drawing.Point[] aoPath, int aiStartIndex, int aiStopIndex)
        {
            double ret;
            ret = 0;
            if (aoPath.Length > 1)
            {
                for (int i = aiStartIndex + 1; i <= aiStopIndex; i++)
                {
                    double dx = aoPath[i].X - aoPath[i - 1].X;
                    double dy = aoPath[i].Y - aoPath[i - 1].Y;
                    ret += Math.Sqrt(dx * dx + dy * dy);
                }
            }
            return ret;
        }

        public static double PathLength(PointD[] aoPath, int aiStartIndex, int aiStopIndex)
        {
            double ret;
            ret = 0;
            if (aoPath.Length > 1)
            {
                for (int i = aiStartIndex + 1; i <= aiStopIndex; i++)
                {
                    double dx = aoPath[i].X - aoPath[i - 1].X;
                    double dy = aoPath[i].Y - aoPath[i - 1].Y;
                    ret += Math.Sqrt(dx * dx + dy * dy);
                }
            }
            return ret;
        }

        /// <summary>
        /// Returns two points afDistance away from aoPoint1, one on each side of the line through
        /// the two points. Example: aoPoint1 (0,0) and aoPoint2 (-1,0) give direction (1,0), so the
        /// points are (0,-d) and (0,d). Coincident points make Len 0 and every coordinate NaN.
        /// </summary>
        public static PointD[] CreatePerpendicularSegments(PointD aoPoint1, PointD aoPoint2, double afDistance)
        {
            PointD[] ret;
            ret = new PointD[2];

            // The direction runs from aoPoint2 toward aoPoint1 and is normalised, so afDistance is
            // the actual offset.
            double dx = aoPoint1.X - aoPoint2.X;
            double dy = aoPoint1.Y - aoPoint2.Y;

            double Len = Math.Sqrt(dx * dx + dy * dy);
            double DirX = dx / Len;
            double DirY = dy / Len;

            double DistX = afDistance * DirX;
            double DistY = afDistance * DirY;

            // Index 0 offsets along the direction turned by -90 degrees, and index 1 along the
            // direction turned by +90 degrees.
            ret[0].X = aoPoint1.X + DistY;
            ret[0].Y = aoPoint1.Y - DistX;
            ret[1].X = aoPoint1.X - DistY;
            ret[1].Y = aoPoint1.Y + DistX;
            return ret;
        }

        /// <summary>
        /// Builds a segment 2 * aHalfLength long, centred on the given point and perpendicular to
        /// afHeading in radians, and writes its ends into the two ref arguments. Example: heading 0
        /// and half-length 1 at the origin give right (0,-1) and left (0,1).
        /// </summary>
        public static void CreateLineEndPoints(double afCenterX, double afCenterY, double afHeading, double aHalfLength, ref PointD aLeftPoint, ref PointD aRightPoint)
        {
            // Get the deltas
            double dx = aHalfLength * Math.Cos(afHeading);
            double dy = aHalfLength * Math.Sin(afHeading);

            // Apply them
            aRightPoint.X = afCenterX + dy;
            aRightPoint.Y = afCenterY - dx;
            aLeftPoint.X = afCenterX - dy;
            aLeftPoint.Y = afCenterY + dx;
        }

        /// <summary>
        /// The angle is in radians from the +X axis.
        /// </summary>
        public static void PointOnCircle(PointD aoCenter, double afAngle, double afRadius, ref PointD aoPoint)
        {
            aoPoint.X = aoCenter.X + afRadius * Math.Cos(afAngle);
            aoPoint.Y = aoCenter.Y + afRadius * Math.Sin(afAngle);
        }

        /// <summary>
        /// Float entry point; the private helper widens the coordinates to double and always treats
        /// the path as closed.
        /// </summary>
        public static PointD[] CreateSubPath(float[] afPathX, float[] afPathY, float afStartX, float afStartY, float afStopX, float afStopY)
        {
            var path = new List<PointD>();
            CreateSubPath(
                afPathX,
                afPathY,
                afStartX,
                afStartY,
                afStopX,
                afStopY,
                path);

            return path.ToArray();
        }

        private static void CreateSubPath(float[] afPathX, float[] afPathY, float afStartX, float afStartY, float afStopX, float afStopY, ICollection<PointD> aoPath)
        {
            double[] xCopy = new double[afPathX.Length];
            double[] yCopy = new double[afPathY.Length];
            for (int i = 0; i < afPathX.Length; i++)
            {
                xCopy[i] = afPathX[i];
                yCopy[i] = afPathY[i];
            }
            // Wraparound is fixed to true here, so the closing segment back to point 0 is always a
            // candidate.
            CreateSubPath(xCopy, yCopy, (double)afStartX, (double)afStartY, (double)afStopX, (double)afStopY, aoPath, true);
        }

        public static PointD[] CreateSubPath(double[] afPathX, double[] afPathY, double afStartX, double afStartY, double afStopX, double afStopY, bool abWraparound)
        {
            var path = new List<PointD>();
            CreateSubPath(
                afPathX,
                afPathY,
                afStartX,
                afStartY,
                afStopX,
                afStopY,
                path,
                abWraparound);

            return path.ToArray();
        }

        /// <summary>
        /// Emits the start point's foot on its nearest segment, then the path vertices in between,
        /// then the stop point's foot.
        /// </summary>
        private static void CreateSubPath(double[] afPathX, double[] afPathY, double afStartX, double afStartY, double afStopX, double afStopY, ICollection<PointD> aoPath, bool abWraparound)
        {
            ClosestSegmentStats StartStats;
            ClosestSegmentStats StopStats;

            StartStats = ClosestSegmentToPoint(afStartX, afStartY, afPathX, afPathY, abWraparound);
            // A StopIndex of 0 comes from the closing segment back to point 0. Resetting it to
            // StartIndex makes the vertex copy begin at that segment's start vertex instead of
            // wrapping to point 0.
            if (StartStats.StopIndex == 0)
            {
                StartStats.StopIndex = StartStats.StartIndex;
            }
            StopStats = ClosestSegmentToPoint(afStopX, afStopY, afPathX, afPathY, abWraparound);
            if (StopStats.StopIndex == 0)
            {
                StopStats.StopIndex = StopStats.StartIndex;
            }

            aoPath.Add(StartStats.ClosestPointStats.Intersection);
            // Copies vertices from the end of the start segment through the start of the stop
            // segment. Example: with start nearest segment 1-2 and stop nearest segment 3-4, the
            // output is the start foot, vertex 2, vertex 3, then the stop foot. If the stop
            // segment comes before the start segment, no vertices are copied.
            for (int i = StartStats.StopIndex; i <= StopStats.StartIndex; i++)
            {
                aoPath.Add(new PointD(afPathX[i], afPathY[i]));
            }
            // The stop foot is skipped when it equals the last point already added, so it is not
            // duplicated.
            if ((aoPath.Last().X != StopStats.ClosestPointStats.Intersection.X) || (aoPath.Last().Y != StopStats.ClosestPointStats.Intersection.Y))
            {
                aoPath.Add(StopStats.ClosestPointStats.Intersection);
            }
        }

        /// <summary>
        /// Returns a path in which no gap is longer than afSegmentLength. Every original vertex is
        /// kept, and points are inserted at multiples of that length along each segment.
        /// </summary>
        public static Tuple<double[], double[]> UpsamplePath(double[] afX, double[] afY, double afSegmentLength)
        {
            double pathLength = PathLength(afX, afY);
            // A path no longer than one step comes back as the very same arrays, not copies.
            if (pathLength <= afSegmentLength)
            {
                // No need to upsample
                return new Tuple<double[], double[]>(afX, afY);
            }

            // Upsample the X's and Y's based on the line length
            var newX = new List<double>(afX.Length + (int)Math.Floor(afSegmentLength / pathLength));
            var newY = new List<double>(afY.Length + (int)Math.Floor(afSegmentLength / pathLength));
            // Each vertex except the last is added, followed by its segment's inserted points; the
            // final vertex is appended once after the loop.
            for (int i = 0; i < afX.Length - 1; i++)
            {
                newX.Add(afX[i]);
                newY.Add(afY[i]);

                // After adding a point, determine how many extra point(s) to add based on the segment length
                var mult = 1;
                // Points are inserted at multiples of afSegmentLength from each segment's start.
                // The loop stops once the distance reaches that segment's end. Example: a 10-long
                // segment with step 3 gains points at 3, 6 and 9.
                while (true)
                {
                    var dist = mult * afSegmentLength;
                    // Stopping once the step reaches the segment's length keeps the end vertex
                    // from being added twice; a zero-length segment gets no inserted points.
                    if (LineLength(afX[i], afY[i], afX[i + 1], afY[i + 1]) <= dist)
                    {
                        break;
                    }

                    // Tolerance 0 lets any segment of non-zero length be interpolated.
                    var pt = CoordinateOnSegment(afX[i], afY[i], afX[i + 1], afY[i + 1], dist, 0);
                    if (!pt.IsValid)
                    {
                        break;
                    }

                    newX.Add(pt.X);
                    newY.Add(pt.Y);

                    mult++;
                }
            }

            // Add the last point
            newX.Add(afX.Last());
            newY.Add(afY.Last());

            return new Tuple<double[], double[]>(newX.ToArray(), newY.ToArray());
        }
    }

    /// <summary>
    /// Adapts separate X and Y lists. Length comes from x alone and is captured once in the
    /// constructor, so later changes to the list's count are not seen.
    /// </summary>
    public class ListCoordinateSequenceDouble : I2DCoordinateSequenceDouble
    {
        private readonly IReadOnlyList<double> _x;
        private readonly IReadOnlyList<double> _y;

        public int Length { get; }

        public ListCoordinateSequenceDouble(IReadOnlyList<double> x, IReadOnlyList<double> y)
        {
            _x = x;
            _y = y;
            Length = x.Count;
        }

        public double GetX(int index)
        {
            return _x[index];
        }

        public double GetY(int index)
        {
            return _y[index];
        }

    }

    /// <summary>
    /// Adapts a PointD array, holding a reference to it; Length is fixed at construction.
    /// </summary>
    public class PointCoordinateSequenceDouble : I2DCoordinateSequenceDouble
    {
        public int Length { get; }

        public double GetX(int index)
        {
            return data[index].X;
        }

        public double GetY(int index)
        {
            return data[index].Y;
        }

        private readonly PointD[] data;

        public PointCoordinateSequenceDouble(PointD[] source)
        {
            data = source;
            Length = source.Length;
        }
    }

    /// <summary>
    /// Result of CoordinateOnPath: the vertices before and after the point (-1 where there is
    /// none), the point itself, and its segment's heading in radians. A NaN point with -1 indexes
    /// means the distance could not be placed.
    /// </summary>
    public class PointOnPathInfo
    {
        public int PreviousIndex { get; set; }

        public int NextIndex { get; set; }

        public PointD Point { get; set; }

        public double Angle { get; set; }
    }
}
