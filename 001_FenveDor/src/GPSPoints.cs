/*
 * Holds one run's GPS samples. Each sample carries a trigger sequence and a cumulative distance in
 * feet, and the class converts between distance, trigger count, time and latitude/longitude.
 * AddPoint appends to RawPoints in arrival order and records where the trigger range begins and
 * ends; Values and AllValues trim repeated distances at the ends. AcceptableValues filters by HDOP
 * or by dead-reckoning flags. Its two variants, the HDOP limit and the inch-by-inch station table
 * are each computed on first use and then kept, so all points should be added before any lookup.
 * Most lookups find the valid pair around a distance, project from both ends along the
 * great-circle bearing and take the midpoint, extrapolating from the end pair outside the recorded
 * range.
 */
using System;
using System.Collections.Generic;
using System.Diagnostics;
using System.Linq;
using Analysis.Interpolation;
using Analysis.Statistics;
using UnitsLib;

namespace FenveDor
{
	/// <summary>
	/// Serializable so the raw samples, cached arrays and index markers are stored together with
	/// the object.
	/// </summary>
	[Serializable]
	public class GPSPoints
	{
		/// <summary>
		/// Graded in DistanceToLatLonStation. The gap between the two points around a distance is
		/// compared with the distance covered in one receiver step: under twice that step is High,
		/// under six times is Medium, and anything larger is Low. Extrapolated results are also
		/// Low, and NotFound is used when fewer than two valid points exist.
		/// </summary>
		[Serializable]
		public enum InterpolationConfidence
		{
			High,          //under 2 samples
			Medium,        //2 to 6 samples
			Low,           // over 6 samples
			NotFound       //did not find
		}

		/// <summary>
		/// Immutable result of one interpolation: a position, the station in feet it was computed
		/// for, and its confidence. A default instance has zero coordinates and High confidence,
		/// because High is the first enum member.
		/// </summary>
		[Serializable]
		public struct LatLonStation
		{
			public double Latitude { get; private set; }

			public double Longitude { get; private set; }

			public double Station { get; private set; }

			public InterpolationConfidence Confidence { get; private set; }

			public LatLonStation(double aLatitude, double aLongitude, double aStation, InterpolationConfidence aConfidence)
			{
				Latitude = aLatitude;
				Longitude = aLongitude;
				Station = aStation;
				Confidence = aConfidence;
			}
		}

		/// <summary>
		/// Every received sample in arrival order. AddPoint is the only method here that can empty
		/// it, and only while it holds fewer than 20 points.
		/// </summary>
		public List<GPSPoint> RawPoints { get; private set; } = new List<GPSPoint>();

		/// <summary>
		/// Trigger bounds from the two-argument constructor; they stay null with the default
		/// constructor. Comparisons against a null uint? are false, so AddPoint then never sets
		/// _preIndex or _postIndex.
		/// </summary>
		private uint? _beginningTrigger;
		private uint? _endingTrigger;
		/// <summary>
		/// Null until the eleventh point arrives. It is then set once from the spacing of two
		/// consecutive timestamps.
		/// </summary>
		private bool? _highAccuracyRceiver;
		/// <summary>
		/// Station table at one-inch spacing from the first to the last raw distance. It is built
		/// by the first GPSPointToStation call that has at least three raw points.
		/// </summary>
		private LatLonStation[] _interpolatedGPS;
		/// <summary>
		/// Caches of AcceptableValues with and without dead reckoning. They are filled on first use
		/// and not rebuilt when RawPoints changes.
		/// </summary>
		private GPSPoint[] _validPointsPlusDR;
		private GPSPoint[] _validPointsOnly;
		/// <summary>
		/// Both hold -1 until set. Each is stored as RawPoints.Count right after an add, which is
		/// one past the index of the point that crossed the trigger.
		/// </summary>
		private int _preIndex = -1;
		private int _postIndex = -1;
		/// <summary>
		/// NaN marks the HDOP limit as not yet computed; MaxAcceptableHDOP replaces it on first
		/// read.
		/// </summary>
		private double _maxAcceptableHDOP = double.NaN;

		public GPSPoints()
		{
			RawPoints = new List<GPSPoint>();
		}

		/// <summary>
		/// The triggers are rounded with Math.Round's default to-even rule, so 12.5 becomes 12 and
		/// 13.5 becomes 14.
		/// </summary>
		public GPSPoints(double BeginningTrigger, double EndingTrigger)
		{
			RawPoints = new List<GPSPoint>();
			this._beginningTrigger = (uint)Math.Round(BeginningTrigger);
			this._endingTrigger = (uint)Math.Round(EndingTrigger);
		}

		/// <summary>
		/// Returns the GPS points in the range of BeginningTrigger to EndingTrigger
		/// </summary>
		public GPSPoint[] Values
		{
			// Trims only when both markers are above zero; otherwise it returns all raw points
			// with no end cleanup. Example: the beginning trigger is crossed by the 5th point and
			// the ending trigger by the 40th, so _preIndex=5 and _postIndex=40. GetRange(5, 35)
			// then covers indices 5..39: the range starts after the beginning crossing point and
			// includes the ending one.
			get
			{
				if (_preIndex > 0 && _postIndex > 0)
				{
					return EnsureUniqueLocation(RawPoints.GetRange(_preIndex, _postIndex - _preIndex));
				}

				return RawPoints.ToArray();
			}
			set
			{
				// Replaces the list only. The trigger markers, receiver flag, HDOP limit and
				// cached arrays keep their earlier values.
				RawPoints = new List<GPSPoint>(value);
			}
		}

		public GPSPoint[] AllValues()
		{
			return EnsureUniqueLocation(RawPoints);
		}

		/// <summary>
		/// Walks RawPoints from the second to the next-to-last point, because each test needs both
		/// neighbours. The first and last raw points are therefore never returned, and the first
		/// one serves only as the starting reference. A point is kept when it also advances beyond
		/// the last kept point by more than MinimumFtPerSample and its distance differs from that
		/// point's.
		/// </summary>
		public GPSPoint[] AcceptableValues(bool AllowDeadReckoning = true, double MinimumFtPerSample = -1)
		{
			List<GPSPoint> ret = new List<GPSPoint>();

			if (RawPoints.Count > 0)
			{
				GPSPoint lastPoint = RawPoints[0];
				if (AllowDeadReckoning)
				{
					//Start with location 2, location one is always the starting location regardless of distance
					for (int i = 1; i < RawPoints.Count - 1; i++)
					{
						// All three consecutive points must pass the HDOP test. Reading
						// MaxAcceptableHDOP here fixes the limit from whatever RawPoints holds at
						// that moment.
						bool allGood = (RawPoints[i - 1].Acceptable(MaxAcceptableHDOP) && RawPoints[i].Acceptable(MaxAcceptableHDOP) && RawPoints[i + 1].Acceptable(MaxAcceptableHDOP));

						bool highSpeed = false;
						if (!allGood)
						{
							// Fallback for points that fail the HDOP test. A step of 10 ft or more
							// is still kept when the logged distance agrees with the haversine
							// distance to within 10 ft. Example: last kept point at 200 ft, this
							// one at 215 ft (step 15), haversine 12 ft gives |15-12|=3, so it is
							// kept.
							highSpeed = (RawPoints[i].DistanceFeet - lastPoint.DistanceFeet >= 10);
							if (highSpeed)
							{
								double diff = RawPoints[i].DistanceFeet - lastPoint.DistanceFeet;
								double distGPS = GpsUtilities.DistanceHaversineFeet(RawPoints[i].LatiudeDecimalDegrees, RawPoints[i].LongitudeDecimalDegrees, lastPoint.LatiudeDecimalDegrees, lastPoint.LongitudeDecimalDegrees, 0);
								highSpeed = Math.Abs(diff - distGPS) < 10;
							}
						}

						// lastPoint moves only when a point is kept, so the next step is measured
						// from the last accepted sample, not the previous raw one. Example:
						// MinimumFtPerSample 5, last kept 100 ft, this point 104 ft: the 4 ft step
						// is rejected.
						if ((allGood || highSpeed) && lastPoint.DistanceFeet != RawPoints[i].DistanceFeet && RawPoints[i].DistanceFeet - lastPoint.DistanceFeet > MinimumFtPerSample)
						{
							ret.Add(RawPoints[i]);
							lastPoint = RawPoints[i];
						}
					}
				}
				else
				{
					for (int i = 1; i < RawPoints.Count - 1; i++)
					{
						// Without dead reckoning only each point's AcceptableNoDeadReckoning flag
						// matters. The HDOP limit is not consulted and no high-speed fallback
						// applies.
						if (RawPoints[i - 1].AcceptableNoDeadReckoning && RawPoints[i].AcceptableNoDeadReckoning && RawPoints[i + 1].AcceptableNoDeadReckoning &&
							lastPoint.DistanceFeet != RawPoints[i].DistanceFeet && RawPoints[i].DistanceFeet - lastPoint.DistanceFeet > MinimumFtPerSample)
						{
							ret.Add(RawPoints[i]);
							lastPoint = RawPoints[i];
						}
					}
				}
			}

			return ret.ToArray();
		}

		private GPSPoint[] ValidPointsPlusDR()
		{
			if (_validPointsPlusDR == null)
			{
				// Built once. Later changes to RawPoints do not reach callers of this cache.
				_validPointsPlusDR = AcceptableValues(true);        //assume MaxAcceptableHDOP
			}
			return _validPointsPlusDR;
		}

		private GPSPoint[] ValidPointsOnly()
		{
			if (_validPointsOnly == null)
			{
				_validPointsOnly = AcceptableValues(false);         //assume MaxAcceptableHDOP
			}
			return _validPointsOnly;
		}

		/// <summary>
		/// LINQ Distinct keeps the first of each group the comparer treats as equal, in the
		/// original order.
		/// </summary>
		GPSPoint[] DistinctPoints(GPSPoint[] full)
		{
			return new List<GPSPoint>(full).Distinct(new GPSPointEqualityComparer()).ToArray();
		}

		public bool DataPresent
		{
			get
			{
				return (RawPoints.Count > 0);
			}
		}

		public int PointCount
		{
			get
			{
				return RawPoints.Count;
			}
		}

		public bool HighAccuracyRceiver
		{
			get
			{
				// Reports false both before the rate is known and when the receiver was judged
				// slow.
				return (_highAccuracyRceiver == null || !_highAccuracyRceiver.Value) ? false : true;
			}
		}

		/// <summary>
		/// The limit is the ceiling of the mean plus the sample standard deviation of all raw HDOP
		/// values, clamped to 6..15. It is computed once. Example: mean 9.3 and stdev 4.1 give
		/// ceil(13.4)=14. Mean 1.2 and stdev 0.8 give 2, which is raised to 6.
		/// </summary>
		internal double MaxAcceptableHDOP
		{
			get
			{
				if (double.IsNaN(_maxAcceptableHDOP))
				{
					double[] hdopValues = RawPoints.Select(x => (double)x.HDOP).ToArray();

					//If the GPS has a much better HDOP than the prior run make sure 
					//that large values aren't eliminated if new HDOP is much higher
					//probably indicative of a new/old logger
					double stdev = StandardDeviation.SampleStandardDeviation(hdopValues);
					double range = Math.Ceiling(hdopValues.Average() + stdev);
					if (range > 15) //was there are times when there are no valid samples and this was all garbage - HDOP shouldn't be runningi above 15 in any case
					{
						range = 15;
					}
					if (range < 6)
					{
						range = 6;
					}

					_maxAcceptableHDOP = range;
				}

				return _maxAcceptableHDOP;
			}
		}

		public void AddPoint(GPSPoint point)
		{
			// The reset applies only while fewer than 20 points are held and the new trigger is
			// lower than the last one. The new point then becomes the first entry. The markers and
			// receiver flag are left as they were.
			if (RawPoints.Count > 0 && RawPoints.Count < 20 && RawPoints.Last().TriggerSequence > point.TriggerSequence)
			{
				//For the special case when an overrun occurred prior to the time the legacy
				//GPS data is collected but the overrun did not occurr at the time data was collected
				//In that case begin again with the first GPS point that was received during data collection
				//This primarily occured during very early testing
				RawPoints.Clear();
			}

			RawPoints.Add(point);

			// Checked on every add from the 11th point onward until decided. Points 100 ms apart
			// mark a fast receiver; points 1 s apart mark a slow one. The value never changes
			// afterwards.
			if (_highAccuracyRceiver == null && RawPoints.Count > 10)
			{
				var diff = point.DateAndTime.Subtract(RawPoints[RawPoints.Count - 2].DateAndTime);
				var diffmSec = diff.TotalMilliseconds;
				_highAccuracyRceiver = diffmSec < 200;		//probably 10Hz
			}

			uint trigger = point.TriggerSequence;
			// The ending trigger is tested only in the else branch. While a beginning trigger is
			// set and not yet crossed, the end cannot be recorded, so the end is found only after
			// the start.
			if (RawPoints.Count > 1 && _beginningTrigger > 0 && _preIndex < 0)
			{
				if (trigger >= _beginningTrigger)
				{
					_preIndex = RawPoints.Count;
				}
			}
			else if (RawPoints.Count > 2 && _endingTrigger > 0 && _postIndex < 0 && trigger >= _endingTrigger)
			{
				_postIndex = RawPoints.Count;
			}
		}

		/// <summary>
		/// Works on a copy, so RawPoints itself is unchanged.
		/// </summary>
		private GPSPoint[] EnsureUniqueLocation(List<GPSPoint> original)
		{
			List<GPSPoint> ret = new List<GPSPoint>(original);

			//In the case where the legacy GPS didn't start until the measurement took place
			//the beginning GPS would be repeated
			for (int i = 0; i < RawPoints.Count / 2 - 1 && i < ret.Count - 1; i++)
			{
				if (ret[i].DistanceFeet == ret[i + 1].DistanceFeet)
				{
					ret.RemoveAt(i);
					i--;
				}
			}

			//The last half dozen GPSes might have zero distance because the distance is compared to next event
			for (int i = ret.Count - 1; i > ret.Count / 2 && i > 0; i--)
			{
				if (ret[i].DistanceFeet == ret[i - 1].DistanceFeet)
				{
					ret.RemoveAt(i);
				}
			}
			return ret.ToArray();
		}


		/// <summary>
		/// Returns an interpolated trigger for a position. Valid points are taken without dead
		/// reckoning and recomputed on every call. The result is 0 when the nearest point is first
		/// or within the last two, and -1 only if an exception was logged.
		/// </summary>
		public double GPSPointToTrigger(double latitude, double longitude)
		{
			double retval = -1.0;

			int closestIndex = -1;
			double closestDist = double.MaxValue;
			GPSPoint[] validPoints = AcceptableValues(false);

			//Find the closest point
			for (int i = 0; i < validPoints.Length; i++)
			{
				var v = validPoints[i];
				double distance = GpsUtilities.DistanceHaversineFeet(v.LatiudeDecimalDegrees, v.LongitudeDecimalDegrees, latitude, longitude);
				if (distance < closestDist)
				{
					closestDist = distance;
					closestIndex = i;
				}
			}

			try
			{
				// Only the nearer neighbour of the closest point is used, and the two triggers are
				// weighted so the closer sample counts more. Example: distBefore 30 and
				// closestDist 10 give weights 0.25/0.75; triggers 100 and 110 give 107.5.
				if (closestIndex > 0 && closestIndex < validPoints.Length - 2)
				{
					GPSPoint before = validPoints[closestIndex - 1];
					GPSPoint after = validPoints[closestIndex + 1];

					double distBefore = GpsUtilities.DistanceHaversineFeet(before.LatiudeDecimalDegrees, before.LongitudeDecimalDegrees, latitude, longitude);
					double distAfter = GpsUtilities.DistanceHaversineFeet(after.LatiudeDecimalDegrees, after.LongitudeDecimalDegrees, latitude, longitude);

					if (distBefore < distAfter)
					{
						double beforeRatio = (distBefore / (distBefore + closestDist));
						double afterRatio = 1 - beforeRatio;

						retval = before.TriggerSequence * afterRatio + validPoints[closestIndex].TriggerSequence * beforeRatio;
					}
					else
					{
						double afterRatio = (distAfter / (distAfter + closestDist));
						double beforeRatio = 1 - afterRatio;

						retval = after.TriggerSequence * beforeRatio + validPoints[closestIndex].TriggerSequence * afterRatio;
					}
				}
				else
				{
					retval = 0;
				}
			}
			catch (Exception e)
			{
				RaltalinProGlobal.Write(new StackTrace(true), "StationLocator", "GPSPointToStation - " + e.Message);
			}

			return retval;
		}

		/// <summary>
		/// Maps a position to a station by brute-force nearest search over the inch table. It
		/// returns -1 without a unit conversion when fewer than three raw points exist. If the
		/// table is empty, the out-of-range index is caught and logged, and the result stays -1
		/// with NotFound before the unit scaling.
		/// </summary>
		public double GPSPointToStation(double latitude, double longitude, out double distance, out InterpolationConfidence confidence,
			UnitsLib.LengthUnits units = UnitsLib.LengthUnits.Feet)
		{
			double retval = -1.0;
			int index = 0;
			double closestDist = double.MaxValue;
			double lat = latitude;
			double lon = longitude;
			distance = 0;
			confidence = InterpolationConfidence.NotFound;

			if (RawPoints.Count < 3)
			{
				return -1;
			}

			if (_interpolatedGPS == null)
			{
				var startPoint = RawPoints.First();
				// One entry per inch of distance covered, so a 10,000 ft run gives 120,000
				// entries. Every call then runs that many haversine evaluations.
				int totalInchesSearched = (int)((RawPoints.Last().DistanceFeet - startPoint.DistanceFeet) * Conversions.FEET_TO_INCHES);

				_interpolatedGPS = new LatLonStation[totalInchesSearched];
				int searchIndex = 0;
				double curDistance = startPoint.DistanceFeet;
				var validPoints = ValidPointsPlusDR();
				for (int InterpolatedGPSIndex = 0; InterpolatedGPSIndex < _interpolatedGPS.Length; InterpolatedGPSIndex++)
				{
					double actual = curDistance + (double)InterpolatedGPSIndex / Conversions.FEET_TO_INCHES;
					// Each lookup returns the index of its lower point, and the next lookup starts
					// near it. Stepping forward one inch at a time keeps that scan short.
					searchIndex = DistanceToLatLonStation(validPoints, actual, out _interpolatedGPS[InterpolatedGPSIndex], searchIndex);
				}
			}

			for (int i = 0; i < _interpolatedGPS.Length; i++)
			{
				double testDist = GpsUtilities.DistanceHaversineFeet(_interpolatedGPS[i].Latitude, _interpolatedGPS[i].Longitude, lat, lon);
				if (testDist < closestDist)
				{
					closestDist = testDist;
					index = i;
				}
			}

			try
			{
				// The offset is computed only away from the table ends. It is the difference
				// between the closest entry's distance and its nearer neighbour's. Anything over 1
				// ft is treated as 0.
				if (index > 1 && index < _interpolatedGPS.Length - 1)
				{
					double prevDist = GpsUtilities.DistanceHaversineFeet(_interpolatedGPS[index - 1].Latitude, _interpolatedGPS[index - 1].Longitude, lat, lon);
					double nextDist = GpsUtilities.DistanceHaversineFeet(_interpolatedGPS[index + 1].Latitude, _interpolatedGPS[index + 1].Longitude, lat, lon);

					distance = (prevDist < nextDist) ? closestDist - prevDist : nextDist - closestDist;

					if (distance > 1.0)
					{
						distance = 0;
					}
				}

				retval = _interpolatedGPS[index].Station;
				confidence = _interpolatedGPS[index].Confidence;
			}
			catch (Exception e)
			{
				RaltalinProGlobal.Write(new StackTrace(true), "StationLocator", "GPSPointToStation - " + e.Message);
			}

			// The station is stored in feet. Feet, and any unit not listed, pass through
			// unchanged.
			switch (units)
			{
				case UnitsLib.LengthUnits.Meters:
					retval *= Conversions.FEET_TO_METERS;
					break;
				case UnitsLib.LengthUnits.Miles:
					retval *= Conversions.FEET_TO_MILES;
					break;
				case UnitsLib.LengthUnits.Kilometers:
					retval *= Conversions.FEET_TO_KILOMETERS;
					break;
			}

			return retval;
		}

		/// <summary>
		/// Returns the closest gps point to the data point
		/// </summary>
		public GPSPoint ClosestTriggerGPSPoint(double trigger)
		{
			GPSPoint ret = new GPSPoint();

			for (int i = 0; i < RawPoints.Count - 1; i++)
			{
				if (RawPoints[i].TriggerSequence <= trigger && trigger < RawPoints[i + 1].TriggerSequence)
				{
					return RawPoints[i];
				}
			}

			return ret;
		}

		/// <summary>
		/// Ranks points by the sum of the absolute latitude and longitude differences in degrees,
		/// with no spherical distance. Ties keep the earlier point. An empty list returns -1.
		/// </summary>
		public double ClosestDistanceFeetToLatLon(double LatiudeDecimalDegrees, double LongitudeDecimalDegrees)
		{
			GPSPoint gps = null;
			double lastdist = double.MaxValue;

			foreach (GPSPoint point in RawPoints)
			{
				double curdist = Math.Abs(point.LatiudeDecimalDegrees - LatiudeDecimalDegrees) + Math.Abs(point.LongitudeDecimalDegrees - LongitudeDecimalDegrees);

				if (curdist < lastdist)
				{
					lastdist = curdist;
					gps = point;
				}
			}

			return gps != null ? gps.DistanceFeet : -1;
		}

		/// <summary>
		/// The return value feeds the next call's startSearchIndex, and the scan starts 10 points
		/// before it. It is the lower index of the pair found, 0 or the last index when
		/// extrapolating, and -1 when there are fewer than two points or no pair matched.
		/// </summary>
		public int DistanceToLatLonStation(GPSPoint[] validPoints, double distance, out LatLonStation latlon, int startSearchIndex = 0)
		{
			if (validPoints.Length == 0)
			{
				latlon = new LatLonStation(0.0, 0.0, 0.0, InterpolationConfidence.NotFound);
				return -1;
			}
			else if (validPoints.Length == 1)
			{
				latlon = new LatLonStation(
					validPoints[0].LatiudeDecimalDegrees, validPoints[0].LongitudeDecimalDegrees, distance, InterpolationConfidence.NotFound);
				return -1;
			}

			//Extrapolate backwards
			if (distance < validPoints[0].DistanceFeet)
			{
				GPSPoint beforePoint = validPoints[0];
				GPSPoint afterPoint = validPoints[1];

				var beforeLatR = GpsUtilities.DegreesToRadians(beforePoint.LatiudeDecimalDegrees);
				var beforeLonR = GpsUtilities.DegreesToRadians(beforePoint.LongitudeDecimalDegrees);
				var afterLatR = GpsUtilities.DegreesToRadians(afterPoint.LatiudeDecimalDegrees);
				var afterLonR = GpsUtilities.DegreesToRadians(afterPoint.LongitudeDecimalDegrees);

				var curBearing = GpsUtilities.BearingRad(beforeLatR, beforeLonR, afterLatR, afterLonR);

				GpsUtilities.DestinationPointRadians(beforeLatR, beforeLonR, curBearing, distance - beforePoint.DistanceFeet,
					UnitsLib.LengthUnits.Feet, out double latP, out double lonP);

				var latDegrees = latP * 180 / Math.PI;
				var lonDegrees = lonP * 180 / Math.PI;
				latlon = new LatLonStation(
					latDegrees, lonDegrees, distance, InterpolationConfidence.Low);

				return 0;
			}

			//Extrapolate forward
			if (distance > validPoints[validPoints.Length - 1].DistanceFeet)
			{
				GPSPoint beforePoint = validPoints[validPoints.Length - 2];
				GPSPoint afterPoint = validPoints[validPoints.Length - 1];

				var beforeLatR = GpsUtilities.DegreesToRadians(beforePoint.LatiudeDecimalDegrees);
				var beforeLonR = GpsUtilities.DegreesToRadians(beforePoint.LongitudeDecimalDegrees);
				var afterLatR = GpsUtilities.DegreesToRadians(afterPoint.LatiudeDecimalDegrees);
				var afterLonR = GpsUtilities.DegreesToRadians(afterPoint.LongitudeDecimalDegrees);

				var curBearing = GpsUtilities.BearingRad(beforeLatR, beforeLonR, afterLatR, afterLonR);

				GpsUtilities.DestinationPointRadians(afterLatR, afterLonR, curBearing, distance - afterPoint.DistanceFeet,
					UnitsLib.LengthUnits.Feet, out double latP, out double lonP);

				var latDegrees = latP * 180 / Math.PI;
				var lonDegrees = lonP * 180 / Math.PI;
				latlon = new LatLonStation(
					latDegrees, lonDegrees, distance, InterpolationConfidence.Low);

				return validPoints.Length - 1;
			}

			//No worries... the inital distance is in range of the data.

			for (int i = Math.Max(startSearchIndex - 10, 0); i < (validPoints.Length - 1); i++)
			{
				//Interpolation between the before and after GPS points
				if (validPoints[i].DistanceFeet <= distance && distance < validPoints[i + 1].DistanceFeet)
				{
					GPSPoint beforePoint = validPoints[i];
					GPSPoint afterPoint = validPoints[i + 1];

					var beforeLatR = GpsUtilities.DegreesToRadians(beforePoint.LatiudeDecimalDegrees);
					var beforeLonR = GpsUtilities.DegreesToRadians(beforePoint.LongitudeDecimalDegrees);
					var afterLatR = GpsUtilities.DegreesToRadians(afterPoint.LatiudeDecimalDegrees);
					var afterLonR = GpsUtilities.DegreesToRadians(afterPoint.LongitudeDecimalDegrees);

					var curBearing = GpsUtilities.BearingRad(beforeLatR, beforeLonR, afterLatR, afterLonR);
					var finalBearing = GpsUtilities.BearingRad(afterLatR, afterLonR, beforeLatR, beforeLonR);

					// There are two estimates: forward from the lower point by the distance past
					// it, and back from the upper point along the reverse bearing by the distance
					// short of it. The midpoint splits any disagreement between the logged
					// distance and the geodesic one.
					GpsUtilities.DestinationPointRadians(beforeLatR, beforeLonR, curBearing, distance - beforePoint.DistanceFeet,
						UnitsLib.LengthUnits.Feet, out double latP, out double lonP);

					GpsUtilities.DestinationPointRadians(afterLatR, afterLonR, finalBearing, (afterPoint.DistanceFeet - distance),
						UnitsLib.LengthUnits.Feet, out double latP1, out double lonP1);

					GpsUtilities.Midpoint(latP, lonP, latP1, lonP1, out double latAvg, out double lonAvg);

					var latDegrees = latAvg * 180 / Math.PI;
					var lonDegrees = lonAvg * 180 / Math.PI;

					var gapMeters = (afterPoint.DistanceFeet - beforePoint.DistanceFeet) * Conversions.FEET_TO_METERS;
					// Distance covered in one receiver step: speed in ft/s divided by 20 for a
					// fast receiver or 5 otherwise, then converted to meters like the gap.
					// Example: 88 ft/s at divisor 5 gives 17.6 ft, so gaps under 35.2 ft are High
					// and under 105.6 ft are Medium.
					var dTraveled = (beforePoint.SpeedOverGroundMph * Conversions.MPH_TO_FPS / (HighAccuracyRceiver ? 20 : 5) * Conversions.FEET_TO_METERS);
					InterpolationConfidence confidence;

					if (gapMeters < dTraveled * 2.0)
					{
						confidence = InterpolationConfidence.High;
					}
					else if (gapMeters < dTraveled * 6.0)
					{
						confidence = InterpolationConfidence.Medium;
					}
					else
					{
						confidence = InterpolationConfidence.Low;
					}

					latlon = new LatLonStation(
						latDegrees, lonDegrees, distance, confidence);
					return i;
				}
			}

			// Reached when the distance equals the last point's distance exactly, because every
			// bracket test is half-open. The result has zero coordinates and the default High
			// confidence.
			latlon = new LatLonStation();
			return -1;
		}

		/// <summary>
		/// This and the next two overloads return true only when the full overload found a
		/// bracketing pair. Extrapolated or single-point results still fill the outs but report
		/// false.
		/// </summary>
		public bool DistanceToLatLon(double DistanceFeet, out double Latitude, out double Longitude, out double Elevation,
			out double CourseOverGround, double WheelpathOffsetFeet = 0)
		{
			double SpeedOverGround = 0;
			GpsLinkStatus GpsLinkStatus = GpsLinkStatus.Invalid;
			DateTime Time = DateTime.MinValue;

			return DistanceToLatLon(DistanceFeet, out Latitude, out Longitude, out Elevation, out CourseOverGround, out SpeedOverGround,
				out GpsLinkStatus, out Time, WheelpathOffsetFeet) > 0;
		}

		public bool DistanceToLatLon(double DistanceFeet, out double Latitude, out double Longitude,
			out double CourseOverGround, double WheelpathOffsetFeet = 0)
		{
			double Elevation = 0;
			double SpeedOverGround = 0;

			GpsLinkStatus GpsLinkStatus = GpsLinkStatus.Invalid;
			DateTime Time = DateTime.MinValue;

			return DistanceToLatLon(DistanceFeet, out Latitude, out Longitude, out Elevation, out CourseOverGround, out SpeedOverGround,
				out GpsLinkStatus, out Time, WheelpathOffsetFeet) > 0;
		}

		public bool DistanceToLatLon(double DistanceFeet, out double Latitude, out double Longitude, double WheelpathOffsetFeet = 0)
		{
			double Elevation = 0;
			double SpeedOverGround = 0;
			double CourseOverGround = 0;
			GpsLinkStatus GpsLinkStatus = GpsLinkStatus.Invalid;
			DateTime timestamp = DateTime.MinValue;

			return DistanceToLatLon(DistanceFeet, out Latitude, out Longitude, out Elevation, out CourseOverGround, out SpeedOverGround, out GpsLinkStatus, out timestamp, WheelpathOffsetFeet) > 0;
		}

		//Special function for use by profiles to include the cog which for our purposes serves as an indication of geometric direction of state
		//course and elevation can both be wrong or at least we shouldn't trust either one of them.
		//cog is also unpredictable and not too useful but at least it is likely to be right and we need it for the geometry so its a worthwhile compromise
		public bool DistanceToLatLonEdges(double DistanceFeet, out double LatitudeL, out double LongitudeL, out double LatitudeR, out double LongitudeR, out double CogDeg)
		{
			LatitudeL = 0;
			LongitudeL = 0;
			LatitudeR = 0;
			LongitudeR = 0;
			CogDeg = -1;

			var validPoints = ValidPointsPlusDR();

			if (validPoints.Length <= 1)
			{
				return false;
			}

			GPSPoint before = null;
			GPSPoint after = null;
			double orgLat = 0;
			double orgLon = 0;

			if (DistanceFeet < validPoints[0].DistanceFeet)
			{
				before = validPoints[0];
				after = validPoints[1];
			}
			else if (DistanceFeet > validPoints[validPoints.Length - 1].DistanceFeet)
			{
				before = validPoints[validPoints.Length - 2];
				after = validPoints[validPoints.Length - 1];
			}
			else
			{
				for (int i = 1; i < validPoints.Length; i++)
				{
					if (validPoints[i - 1].DistanceFeet <= DistanceFeet && DistanceFeet < validPoints[i].DistanceFeet)
					{
						before = validPoints[i - 1];
						after = validPoints[i];
						break;
					}
				}
			}

			if (before != null && after != null)
			{
				double s1Lat = before.LatiudeDecimalDegrees * Math.PI / 180.0;
				double s1Long = before.LongitudeDecimalDegrees * Math.PI / 180.0;
				double s2Lat = after.LatiudeDecimalDegrees * Math.PI / 180.0;
				double s2Long = after.LongitudeDecimalDegrees * Math.PI / 180.0;

				var curBearing = GpsUtilities.BearingRad(s1Lat, s1Long, s2Lat, s2Long);

				GpsUtilities.DestinationPointRadians(s1Lat, s1Long, curBearing, DistanceFeet - before.DistanceFeet,
					UnitsLib.LengthUnits.Feet, out double latP, out double lonP);

				GpsUtilities.DestinationPointRadians(s2Lat, s2Long, curBearing, -(after.DistanceFeet - DistanceFeet),
					UnitsLib.LengthUnits.Feet, out double latP1, out double lonP1);

				// orgLat and orgLon stay in radians because they feed DestinationPointRadians
				// directly below.
				GpsUtilities.Midpoint(latP, lonP, latP1, lonP1, out orgLat, out orgLon);

				CogDeg = GpsUtilities.RadiansToDegrees(curBearing);
			}

			double latL = 0;
			double lonL = 0;
			// Each edge point sits this many feet from the centre.
			double dist2Edge = 3 * 2;       //original triple 3' wide target

			// C# % keeps the sign, so a course of 30 gives -60. As a bearing that points the same
			// way as 300.
			var curBearing1 = ((CogDeg - 90) % 360);
			GpsUtilities.DestinationPointRadians(orgLat, orgLon, curBearing1 * (Math.PI / 180.0d), dist2Edge,
				UnitsLib.LengthUnits.Feet, out latL, out lonL);


			LatitudeL = latL * 180 / Math.PI;
			LongitudeL = lonL * 180 / Math.PI;

			double latR = 0;
			double lonR = 0;

			var curBearing2 = ((CogDeg + 90) % 360);
			GpsUtilities.DestinationPointRadians(orgLat, orgLon, curBearing2 * (Math.PI / 180.0d), dist2Edge,
				UnitsLib.LengthUnits.Feet, out latR, out lonR);

			LatitudeR = latR * 180 / Math.PI;
			LongitudeR = lonR * 180 / Math.PI;

			return true;
		}

		//Convert the distance to position and return both course and speed.  the speed wont be accurate because that interval will cross
		//many gps measurements and doesn't result in meaningful results, however a valid value is returned as a default unless there is only
		//one GPS measurement in the entire set in which case the same value is always returned.
		//Additionally the is an optional Lateral displacement in Wheelpath Offset Feet to effectively shift the position of latitude longitude
		//laterally by x feet from the bearing
		public int DistanceToLatLon(double DistanceFeet, out double Latitude, out double Longitude, out double Elevation,
			out double CourseOverGround, out double SpeedOverGround, out GpsLinkStatus Link, out DateTime Time,
			double WheelpathOffsetFeet = 0, int startIndex = 0)
		{
			int retIndex = -1;
			Latitude = 0;
			Longitude = 0;
			CourseOverGround = -1;
			SpeedOverGround = 0;
			Elevation = -1;
			Link = GpsLinkStatus.Interpolated;
			Time = DateTime.MinValue;

			var validPoints = ValidPointsPlusDR();

			if (validPoints.Length == 0)
			{
				return -1;
			}

			if (validPoints.Length == 1)
			{
				Latitude = validPoints[0].LatiudeDecimalDegrees;
				Longitude = validPoints[0].LongitudeDecimalDegrees;
				Elevation = validPoints[0].ElevationMeters;
				SpeedOverGround = validPoints[0].SpeedOverGroundMph;
				CourseOverGround = validPoints[0].CourseOverGroundDegrees;
				Link = validPoints[0].Status;
				Time = validPoints[0].DateAndTime.ToUniversalTime();
			}
			else
			{
				GPSPoint before = null;
				GPSPoint after = null;

				bool past_beginning = DistanceFeet < validPoints[0].DistanceFeet;
				bool past_ending = DistanceFeet > validPoints[validPoints.Length - 1].DistanceFeet;
				if (past_beginning)
				{
					before = validPoints[0];
					after = validPoints[1];
				}
				else if (past_ending)
				{
					before = validPoints[validPoints.Length - 2];
					after = validPoints[validPoints.Length - 1];
				}
				else
				{
					// The scan begins 10 before startIndex, but never below 1, because each test
					// reads the previous point.
					for (int i = Math.Max(1, startIndex - 10); i < validPoints.Length && Latitude == 0; i++)
					{
						if (validPoints[i - 1].DistanceFeet <= DistanceFeet && DistanceFeet < validPoints[i].DistanceFeet)
						{
							before = validPoints[i - 1];
							after = validPoints[i];
							retIndex = i;
							break;
						}
					}
				}

				if (before != null && after != null)
				{
					double s1Lat = before.LatiudeDecimalDegrees * Math.PI / 180.0;
					double s1Long = before.LongitudeDecimalDegrees * Math.PI / 180.0;
					double s2Lat = after.LatiudeDecimalDegrees * Math.PI / 180.0;
					double s2Long = after.LongitudeDecimalDegrees * Math.PI / 180.0;

					var curBearing = GpsUtilities.BearingRad(s1Lat, s1Long, s2Lat, s2Long);

					GpsUtilities.DestinationPointRadians(s1Lat, s1Long, curBearing, DistanceFeet - before.DistanceFeet,
						UnitsLib.LengthUnits.Feet, out double latP, out double lonP);


					GpsUtilities.DestinationPointRadians(s2Lat, s2Long, curBearing, -(after.DistanceFeet - DistanceFeet),
						UnitsLib.LengthUnits.Feet, out double latP1, out double lonP1);

					GpsUtilities.Midpoint(latP, lonP, latP1, lonP1, out double latAvg, out double lonAvg);

					Latitude = latAvg * 180 / Math.PI;
					Longitude = lonAvg * 180 / Math.PI;

					// A pair found by the scan reports the lower of the two points' status values.
					// Extrapolation keeps Interpolated.
					Link = (GpsLinkStatus)(retIndex > 0 ? Math.Min((int)before.Status, (int)after.Status) : (int)GpsLinkStatus.Interpolated);

					CourseOverGround = GpsUtilities.RadiansToDegrees(curBearing);

					// Speed, elevation and time are weighted by position when the two points lie
					// in different whole feet. Example: 100 ft at 50 mph and 120 ft at 60 mph,
					// queried at 105, give ratio 0.25 and 52.5 mph. Points at 100.2 and 100.9 use
					// the lower point's values.
					if ((int)before.DistanceFeet != (int)after.DistanceFeet )
					{
						double distDiff = after.DistanceFeet - before.DistanceFeet;
						double ratio = (DistanceFeet - before.DistanceFeet) / distDiff;
						double beforeRatio = 1 - ratio;
						SpeedOverGround = before.SpeedOverGroundMph * beforeRatio + after.SpeedOverGroundMph * ratio;
						Elevation = before.ElevationMeters * beforeRatio + after.ElevationMeters * ratio;
						Time = new DateTime((long)(before.DateAndTime.Ticks * beforeRatio + after.DateAndTime.Ticks * ratio));
					}
					else
					{
						SpeedOverGround = before.SpeedOverGroundMph;
						Elevation = before.ElevationMeters;
						Time = before.DateAndTime;
					}
				}
			}

			// Positive offsets move the point 90° clockwise of the course and negative ones 90°
			// counter-clockwise, by the absolute number of feet.
			if (WheelpathOffsetFeet != 0)
			{
				double tempLatitude = 0;
				double tempLongitude = 0;

				double latRadians = GpsUtilities.DegreesToRadians(Latitude);
				double lonRadians = GpsUtilities.DegreesToRadians(Longitude);
				double curBearing = ((CourseOverGround + ((WheelpathOffsetFeet > 0) ? 90 : -90)) % 360);
				GpsUtilities.DestinationPointRadians(latRadians, lonRadians, curBearing * (Math.PI / 180.0d), Math.Abs(WheelpathOffsetFeet),
					UnitsLib.LengthUnits.Feet, out tempLatitude, out tempLongitude);

				Latitude = tempLatitude * 180 / Math.PI;
				Longitude = tempLongitude * 180 / Math.PI;
			}

			return retIndex;
		}

		//Convert the distance to the orientation (but not the Lat/lon)
		//Used for the profile absolute elevation and course angles which require interpolation
		//like all other GPS, but aren't especially tollerant of the transient nature of the GPS 
		//measurements should bad GPS measurements arise.  The idea is to separate the orientation
		//from the position so that there is no buildup/interdependence of prior measurements on
		//subsequent measurements.
		public bool DistanceToBearingRad(double DistanceFeet, out double CourseOverGround)
		{
			CourseOverGround = 0;

			var validPoints = ValidPointsOnly();

			if (validPoints.Length < 2)
			{
				return false;
			}

			if (DistanceFeet < validPoints[0].DistanceFeet)
			{
				return false;
			}
			if (DistanceFeet > validPoints[validPoints.Length - 1].DistanceFeet)
			{
				return false;
			}

			// i runs from 2 to Length-2, so distances in the first or last interval return false.
			// With 5 points only the pairs at indices 1-2 and 2-3 qualify.
			for (int i = 2; i < validPoints.Length - 1; i++)
			{
				if (validPoints[i - 1].DistanceFeet <= DistanceFeet && DistanceFeet < validPoints[i].DistanceFeet)
				{
					GPSPoint before = validPoints[i - 2];
					GPSPoint after = validPoints[i + 1];

					double startLatRad = GpsUtilities.DegreesToRadians(before.LatiudeDecimalDegrees);
					double startLongRad = GpsUtilities.DegreesToRadians(before.LongitudeDecimalDegrees);
					double endLatRad = GpsUtilities.DegreesToRadians(after.LatiudeDecimalDegrees);
					double endLongRad = GpsUtilities.DegreesToRadians(after.LongitudeDecimalDegrees);

					var curBearing = GpsUtilities.BearingRad(startLatRad, startLongRad, endLatRad, endLongRad);

					CourseOverGround = curBearing;
					return true;
				}
			}

			return false;
		}

		/// <summary>
		/// Same pair search and course as DistanceToBearingRad, plus an elevation interpolated by
		/// distance between the same outer points.
		/// </summary>
		public bool DistanceToBearingRadElevMeter(double DistanceFeet, out double CourseOverGround, out double Elevation)
		{
			CourseOverGround = 0;
			Elevation = 0;

			var validPoints = ValidPointsOnly();

			if (validPoints.Length < 2)
			{
				return false;
			}

			if (DistanceFeet < validPoints[0].DistanceFeet)
			{
				return false;
			}
			if (DistanceFeet > validPoints[validPoints.Length - 1].DistanceFeet)
			{
				return false;
			}

			for (int i = 2; i < validPoints.Length - 1; i++)
			{
				if (validPoints[i - 1].DistanceFeet <= DistanceFeet && DistanceFeet < validPoints[i].DistanceFeet)
				{
					GPSPoint before = validPoints[i - 2];
					GPSPoint after = validPoints[i + 1];

					double startLatRad = GpsUtilities.DegreesToRadians(before.LatiudeDecimalDegrees);
					double startLongRad = GpsUtilities.DegreesToRadians(before.LongitudeDecimalDegrees);
					double endLatRad = GpsUtilities.DegreesToRadians(after.LatiudeDecimalDegrees);
					double endLongRad = GpsUtilities.DegreesToRadians(after.LongitudeDecimalDegrees);

					var curBearing = GpsUtilities.BearingRad(startLatRad, startLongRad, endLatRad, endLongRad);

					CourseOverGround = curBearing;
					Elevation = Linear.InterpolateBetween(before.DistanceFeet, before.ElevationMeters, after.DistanceFeet, after.Elevation, DistanceFeet);

					return true;
				}
			}

			return false;
		}

		/// <summary>
		/// Finds the lat/lon to nearest distance without processing for time correlation.
		/// </summary>
		/// <param name="BearingDeg">Bearing from North in degrees</param>
		public bool DistanceToLatLonNoTimeCorrection(double DistanceFeet, out double Latitude, out double Longitude, out double Speed,
			out double BearingDeg, double WheelpathOffsetFeet = 0)
		{
			double CourseOverGround = -1;
			Latitude = 0;
			Longitude = 0;
			Speed = 0;
			BearingDeg = 0;

			var validPoints = ValidPointsPlusDR();

			if (validPoints.Length == 0)
			{
				return false;
			}

			if (validPoints.Length == 1)
			{
				Latitude = validPoints[0].LatiudeDecimalDegrees;
				Longitude = validPoints[0].LongitudeDecimalDegrees;
				Speed = validPoints[0].SpeedOverGroundMph;
				CourseOverGround = validPoints[0].CourseOverGroundDegrees;
				// Example: a course of 270 gives 90, while a course of 90 gives -90, because C# %
				// keeps the sign.
				BearingDeg = (validPoints[0].CourseOverGroundDegrees - 180) % 180;
			}

			if (DistanceFeet < validPoints[0].DistanceFeetNoTimeCorrection)
			{
				var start = validPoints[0];
				double startLatR = GpsUtilities.DegreesToRadians(start.LatiudeDecimalDegrees);
				double startLongR = GpsUtilities.DegreesToRadians(start.LongitudeDecimalDegrees);
				// Extrapolation here follows the end point's own recorded course, not the bearing
				// between two points.
				double curBearR = start.CourseOverGroundDegrees * (Math.PI / 180.0d);

				GpsUtilities.DestinationPointRadians(startLatR, startLongR, curBearR, DistanceFeet - start.DistanceFeet,
					UnitsLib.LengthUnits.Feet, out double latP, out double lonP);

				Latitude = latP * 180 / Math.PI;
				Longitude = lonP * 180 / Math.PI;

				Speed = start.SpeedOverGroundMph;
				BearingDeg = (start.CourseOverGroundDegrees - 180) % 180;
				CourseOverGround = start.CourseOverGroundDegrees;
			}
			else if (DistanceFeet > validPoints[validPoints.Length - 1].DistanceFeetNoTimeCorrection)
			{
				var end = validPoints[validPoints.Length - 1];
				double endLatR = GpsUtilities.DegreesToRadians(end.LatiudeDecimalDegrees);
				double endLongR = GpsUtilities.DegreesToRadians(end.LongitudeDecimalDegrees);
				double curBearR = end.CourseOverGroundDegrees * (Math.PI / 180.0d);

				GpsUtilities.DestinationPointRadians(endLatR, endLongR, curBearR, DistanceFeet - end.DistanceFeet,
					UnitsLib.LengthUnits.Feet, out double latP, out double lonP);

				Latitude = latP * 180 / Math.PI;
				Longitude = lonP * 180 / Math.PI;

				Speed = end.SpeedOverGroundMph;
				BearingDeg = (end.CourseOverGroundDegrees - 180) % 180;
				CourseOverGround = end.CourseOverGroundDegrees;
			}

			for (int i = 1; i < validPoints.Length; i++)
			{
				if (validPoints[i - 1].DistanceFeetNoTimeCorrection <= DistanceFeet && DistanceFeet < validPoints[i].DistanceFeetNoTimeCorrection)
				{

					GPSPoint beforePoint = validPoints[i - 1];
					GPSPoint afterPoint = validPoints[i];

					var beforeLatR = GpsUtilities.DegreesToRadians(beforePoint.LatiudeDecimalDegrees);
					var beforeLonR = GpsUtilities.DegreesToRadians(beforePoint.LongitudeDecimalDegrees);
					var afterLatR = GpsUtilities.DegreesToRadians(afterPoint.LatiudeDecimalDegrees);
					var afterLonR = GpsUtilities.DegreesToRadians(afterPoint.LongitudeDecimalDegrees);

					var curBearing = GpsUtilities.BearingRad(beforeLatR, beforeLonR, afterLatR, afterLonR);
					var finalBearing = GpsUtilities.BearingRad(afterLatR, afterLonR, beforeLatR, beforeLonR);

					GpsUtilities.DestinationPointRadians(beforeLatR, beforeLonR, curBearing, DistanceFeet - beforePoint.DistanceFeet,
						 UnitsLib.LengthUnits.Feet, out double latP, out double lonP);

					GpsUtilities.DestinationPointRadians(afterLatR, afterLonR, finalBearing, (afterPoint.DistanceFeet - DistanceFeet),
						 UnitsLib.LengthUnits.Feet, out double latP1, out double lonP1);

					GpsUtilities.Midpoint(latP, lonP, latP1, lonP1, out double latAvg, out double lonAvg);

					Latitude = latAvg * 180 / Math.PI;
					Longitude = lonAvg * 180 / Math.PI;
					// Speed is the plain average of the two points. Course comes from the lower
					// point, while BearingDeg is the computed great-circle bearing.
					Speed = (beforePoint.SpeedOverGroundMph + afterPoint.SpeedOverGroundMph) / 2;

					CourseOverGround = beforePoint.CourseOverGroundDegrees;
					BearingDeg = curBearing * 180 / Math.PI;
				}
			}

			if (WheelpathOffsetFeet != 0)
			{
				double tempLatitude = 0;
				double tempLongitude = 0;

				double latRadians = GpsUtilities.DegreesToRadians(Latitude);
				double lonRadians = GpsUtilities.DegreesToRadians(Longitude);
				double curBearing = ((CourseOverGround + ((WheelpathOffsetFeet > 0) ? 90 : -90)) % 360);
				GpsUtilities.DestinationPointRadians(latRadians, lonRadians, curBearing * (Math.PI / 180.0d), Math.Abs(WheelpathOffsetFeet),
					UnitsLib.LengthUnits.Feet, out tempLatitude, out tempLongitude);

				Latitude = tempLatitude * 180 / Math.PI;
				Longitude = tempLongitude * 180 / Math.PI;
			}

			return true;
		}

		/// <summary>
		/// Maps a time to a trigger count. Times before the first or after the last valid point are
		/// clamped to that point's trigger, and -1 means no valid points.
		/// </summary>
		public long TimeToTrigger(DateTime dt)
		{
			var validPoints = ValidPointsPlusDR();

			if (validPoints.Length == 0)
			{
				return -1;
			}

			if (dt < validPoints.First().DateAndTime)
			{
				return validPoints.First().TriggerSequence;
			}
			if (dt > validPoints.Last().DateAndTime)
			{
				return validPoints.Last().TriggerSequence;
			}

			for (int i = 1; i < validPoints.Length; i++)
			{
				if (validPoints[i - 1].DateAndTime.Ticks <= dt.Ticks && dt.Ticks <= validPoints[i].DateAndTime.Ticks)
				{
					// diff is the share of the interval still remaining and weights the earlier
					// point. Example: triggers 100 and 200 at t=0 s and t=10 s, queried at 4 s,
					// give diff 0.6 and 140.
					double diff = (double)(validPoints[i].DateAndTime.Ticks - dt.Ticks) / (double)(validPoints[i].DateAndTime.Ticks - validPoints[i - 1].DateAndTime.Ticks);
					return (uint)Math.Round(validPoints[i - 1].TriggerSequence * diff + validPoints[i].TriggerSequence * (1.0 - diff), 0);
				}
			}

			//Find just closest to trigger
			var closest = validPoints.OrderBy(x => Math.Abs(x.DateAndTime.TimeOfDay.TotalMilliseconds - dt.TimeOfDay.TotalMilliseconds)).First();
			if (closest != null)
			{
				return closest.TriggerSequence;
			}

			return -2;  //s/b impossible
		}

		public GPSPoint DistanceToGpsPoint(double Distance, UnitsLib.LengthUnits units)
		{
			var DistanceFeet = UnitConverter.Convert(Distance, units, LengthUnits.Feet);
			return DistanceToGpsPoint(DistanceFeet);
		}

		/// <summary>
		/// Unlike the NoTimeCorrection variant, this method does not stop at the first match. It
		/// returns a new empty GPSPoint when the distance equals the last point's exactly.
		/// </summary>
		public GPSPoint DistanceToGpsPoint(double DistanceFeet)
		{
			GPSPoint ret = new GPSPoint();

			var validPoints = ValidPointsPlusDR();

			if (validPoints.Length == 0)
			{
				return new GPSPoint();
			}
			else if (validPoints.Length == 1)
			{
				return validPoints[0];
			}
			else if (DistanceFeet < validPoints[0].DistanceFeet)
			{
				var start = validPoints[0];
				var startLatR = GpsUtilities.DegreesToRadians(start.LatiudeDecimalDegrees);
				var startLongR = GpsUtilities.DegreesToRadians(start.LongitudeDecimalDegrees);

				// The backward projection uses the starting course, with the distance negative.
				var curBearingR = start.CourseOverGroundDegrees * (Math.PI / 180.0d);

				GpsUtilities.DestinationPointRadians(startLatR, startLongR, curBearingR, DistanceFeet - start.DistanceFeet,
					UnitsLib.LengthUnits.Feet, out double latP, out double lonP);

				ret = new GPSPoint();
				ret.DateAndTime = new DateTime(start.DateAndTime.Ticks);
				ret.LatitudeDDM = DecimalDegreesToCoordinate(latP * 180 / Math.PI);
				ret.LongitudeDDM = DecimalDegreesToCoordinate(lonP * 180 / Math.PI);
				ret.CourseOverGroundDegrees = start.CourseOverGroundDegrees;
				ret.SpeedOverGroundMph = start.SpeedOverGroundMph;
				ret.DistanceFeet = ret.DistanceFeetNoTimeCorrection = DistanceFeet;
				ret.Status = GpsLinkStatus.Interpolated;
				ret.DifferentialStationID = start.DifferentialStationID;
				ret.ElevationMeters = start.ElevationMeters;
				ret.NewGPSFormat = true;
			}
			else if (DistanceFeet > validPoints[validPoints.Length - 1].DistanceFeet)
			{
				var end = validPoints[validPoints.Length - 1];
				var endLatR = GpsUtilities.DegreesToRadians(end.LatiudeDecimalDegrees);
				var endLongR = GpsUtilities.DegreesToRadians(end.LongitudeDecimalDegrees);

				var curBearingR = end.CourseOverGroundDegrees * (Math.PI / 180.0d);

				// Forward extrapolation follows the end point's recorded course, as the backward
				// case does.
				GpsUtilities.DestinationPointRadians(endLatR, endLongR, curBearingR, DistanceFeet - end.DistanceFeet,
					UnitsLib.LengthUnits.Feet, out double latP, out double lonP);

				ret = new GPSPoint();
				ret.DateAndTime = new DateTime(end.DateAndTime.Ticks);
				ret.LatitudeDDM = DecimalDegreesToCoordinate(latP * 180 / Math.PI);
				ret.LongitudeDDM = DecimalDegreesToCoordinate(lonP * 180 / Math.PI);
				ret.CourseOverGroundDegrees = end.CourseOverGroundDegrees;
				ret.SpeedOverGroundMph = end.SpeedOverGroundMph;
				ret.DistanceFeet = ret.DistanceFeetNoTimeCorrection = DistanceFeet;
				ret.Status = GpsLinkStatus.Interpolated;
				ret.CourseOverGroundDegrees = (end.CourseOverGroundDegrees + end.CourseOverGroundDegrees) / 2;
				ret.DateAndTime = new DateTime(end.DateAndTime.Ticks);
				ret.DifferentialStationID = end.DifferentialStationID;
				ret.ElevationMeters = end.ElevationMeters;
				ret.NewGPSFormat = true;
			}

			for (int i = 1; i < validPoints.Length; i++)
			{
				if (validPoints[i - 1].DistanceFeet <= DistanceFeet && DistanceFeet < validPoints[i].DistanceFeet)
				{

					GPSPoint beforePoint = validPoints[i - 1];
					GPSPoint afterPoint = validPoints[i];

					var beforeLatR = GpsUtilities.DegreesToRadians(beforePoint.LatiudeDecimalDegrees);
					var beforeLonR = GpsUtilities.DegreesToRadians(beforePoint.LongitudeDecimalDegrees);
					var afterLatR = GpsUtilities.DegreesToRadians(afterPoint.LatiudeDecimalDegrees);
					var afterLonR = GpsUtilities.DegreesToRadians(afterPoint.LongitudeDecimalDegrees);

					var curBearing = GpsUtilities.BearingRad(beforeLatR, beforeLonR, afterLatR, afterLonR);
					var finalBearing = GpsUtilities.BearingRad(afterLatR, afterLonR, beforeLatR, beforeLonR);

					GpsUtilities.DestinationPointRadians(beforeLatR, beforeLonR, curBearing, DistanceFeet - beforePoint.DistanceFeet,
					   UnitsLib.LengthUnits.Feet, out double latP, out double lonP);

					GpsUtilities.DestinationPointRadians(afterLatR, afterLonR, finalBearing, (afterPoint.DistanceFeet - DistanceFeet),
						 UnitsLib.LengthUnits.Feet, out double latP1, out double lonP1);

					GpsUtilities.Midpoint(latP, lonP, latP1, lonP1, out double latAvg, out double lonAvg);

					// Speed, course, time and elevation are plain averages of the two points, not
					// weighted by where the distance falls between them.
					ret = new GPSPoint();
					ret.LatitudeDDM = DecimalDegreesToCoordinate(latAvg * 180 / Math.PI);
					ret.LongitudeDDM = DecimalDegreesToCoordinate(lonAvg * 180 / Math.PI);
					ret.CourseOverGroundDegrees = beforePoint.CourseOverGroundDegrees;
					ret.SpeedOverGroundMph = (beforePoint.SpeedOverGroundMph + afterPoint.SpeedOverGroundMph) / 2;
					ret.DistanceFeet = ret.DistanceFeetNoTimeCorrection = DistanceFeet;
					ret.Status = GpsLinkStatus.Interpolated;
					ret.CourseOverGroundDegrees = (beforePoint.CourseOverGroundDegrees + afterPoint.CourseOverGroundDegrees) / 2;
					ret.DateAndTime = new DateTime((beforePoint.DateAndTime.Ticks + afterPoint.DateAndTime.Ticks) / 2);
					ret.DifferentialStationID = beforePoint.DifferentialStationID;
					ret.ElevationMeters = (beforePoint.ElevationMeters + afterPoint.ElevationMeters) / 2;
					ret.NewGPSFormat = true;
				}
			}

			return ret;
		}

		/// <summary>
		/// Range tests use DistanceFeetNoTimeCorrection. Extrapolation follows the bearing of the
		/// end pair, and the in-range scan stops at the first match. A point is built only when a
		/// position was computed; otherwise a new empty GPSPoint is returned.
		/// </summary>
		public GPSPoint DistanceToGpsPointNoTimeCorrection(double DistanceFeet)
		{
			GPSPoint ret = new GPSPoint();
			var validPoints = ValidPointsPlusDR();

			if (validPoints.Length == 0)
			{
				return new GPSPoint();
			}
			else if (validPoints.Length == 1)
			{
				return validPoints[0];
			}

			// Nullable so the final block can tell whether any branch produced a position. The
			// values stay in radians until converted there.
			double? latAvg = null;
			double? lonAvg = null;
			double curBearing = 0;
			float SpeedOverGround = 0;
			float ElevationMeters = 0;
			DateTime DateAndTime = new DateTime();
			float DifferentialStationID = 0;

			//Extrapolate backwards
			if (DistanceFeet < validPoints[0].DistanceFeetNoTimeCorrection)
			{
				var beforePoint = validPoints[0];
				var afterPoint = validPoints[1];
				SpeedOverGround = beforePoint.SpeedOverGroundMph;
				DateAndTime = beforePoint.DateAndTime;
				ElevationMeters = beforePoint.ElevationMeters;
				DifferentialStationID = beforePoint.DifferentialStationID;
				var beforeLatR = GpsUtilities.DegreesToRadians(beforePoint.LatiudeDecimalDegrees);
				var beforeLonR = GpsUtilities.DegreesToRadians(beforePoint.LongitudeDecimalDegrees);
				var afterLatR = GpsUtilities.DegreesToRadians(afterPoint.LatiudeDecimalDegrees);
				var afterLonR = GpsUtilities.DegreesToRadians(afterPoint.LongitudeDecimalDegrees);
				curBearing = GpsUtilities.BearingRad(beforeLatR, beforeLonR, afterLatR, afterLonR);
				GpsUtilities.DestinationPointRadians(beforeLatR, beforeLonR, curBearing,
					DistanceFeet - beforePoint.DistanceFeet, UnitsLib.LengthUnits.Feet,
					out double latPoint, out double lonPoint);
				latAvg = latPoint;
				lonAvg = lonPoint;
			}
			else if (DistanceFeet > validPoints[validPoints.Length - 1].DistanceFeetNoTimeCorrection)
			{
				//Extrapolate forward
				var beforePoint = validPoints[validPoints.Length - 2];
				var afterPoint = validPoints[validPoints.Length - 1];
				SpeedOverGround = afterPoint.SpeedOverGroundMph;
				DateAndTime = afterPoint.DateAndTime;
				ElevationMeters = afterPoint.ElevationMeters;
				DifferentialStationID = afterPoint.DifferentialStationID;
				var beforeLatR = GpsUtilities.DegreesToRadians(beforePoint.LatiudeDecimalDegrees);
				var beforeLonR = GpsUtilities.DegreesToRadians(beforePoint.LongitudeDecimalDegrees);
				var afterLatR = GpsUtilities.DegreesToRadians(afterPoint.LatiudeDecimalDegrees);
				var afterLonR = GpsUtilities.DegreesToRadians(afterPoint.LongitudeDecimalDegrees);
				curBearing = GpsUtilities.BearingRad(beforeLatR, beforeLonR, afterLatR, afterLonR);
				GpsUtilities.DestinationPointRadians(afterLatR, afterLonR, curBearing,
					DistanceFeet - afterPoint.DistanceFeet, UnitsLib.LengthUnits.Feet,
					out double latPoint, out double lonPoint);
				latAvg = latPoint;
				lonAvg = lonPoint;
			}
			else
			{
				//No worries... the inital distance is in range of the data.
				for (int i = 1; i < validPoints.Length; i++)
				{
					//Interpolation between the before and after GPS points
					if (validPoints[i - 1].DistanceFeetNoTimeCorrection <= DistanceFeet && DistanceFeet < validPoints[i].DistanceFeetNoTimeCorrection)
					{
						var beforePoint = validPoints[i - 1];
						var afterPoint = validPoints[i];
						SpeedOverGround = (beforePoint.SpeedOverGroundMph + afterPoint.SpeedOverGroundMph) / 2;
						DateAndTime = new DateTime((beforePoint.DateAndTime.Ticks + afterPoint.DateAndTime.Ticks) / 2);
						ElevationMeters = (beforePoint.ElevationMeters + afterPoint.ElevationMeters) / 2;
						DifferentialStationID = beforePoint.DifferentialStationID;
						var beforeLatR = GpsUtilities.DegreesToRadians(beforePoint.LatiudeDecimalDegrees);
						var beforeLonR = GpsUtilities.DegreesToRadians(beforePoint.LongitudeDecimalDegrees);
						var afterLatR = GpsUtilities.DegreesToRadians(afterPoint.LatiudeDecimalDegrees);
						var afterLonR = GpsUtilities.DegreesToRadians(afterPoint.LongitudeDecimalDegrees);
						curBearing = GpsUtilities.BearingRad(beforeLatR, beforeLonR, afterLatR, afterLonR);
						var finalBearing = GpsUtilities.BearingRad(afterLatR, afterLonR, beforeLatR, beforeLonR);
						GpsUtilities.DestinationPointRadians(beforeLatR, beforeLonR, curBearing,
							DistanceFeet - beforePoint.DistanceFeet, UnitsLib.LengthUnits.Feet,
							out double latP, out double lonP);
						GpsUtilities.DestinationPointRadians(afterLatR, afterLonR, finalBearing,
							(afterPoint.DistanceFeet - DistanceFeet), UnitsLib.LengthUnits.Feet,
							out double latP1, out double lonP1);
						GpsUtilities.Midpoint(latP, lonP, latP1, lonP1, out double latPoint, out double lonPoint);
						latAvg = latPoint;
						lonAvg = lonPoint;
						break;
					}
				}
			}

			if (latAvg.HasValue && lonAvg.HasValue)
			{
				ret = new GPSPoint();
				ret.LatitudeDDM = DecimalDegreesToCoordinate(GpsUtilities.RadiansToDegrees(latAvg.Value));
				ret.LongitudeDDM = DecimalDegreesToCoordinate(GpsUtilities.RadiansToDegrees(lonAvg.Value));
				ret.CourseOverGroundDegrees = (float)GpsUtilities.RadiansToDegrees(curBearing);
				ret.SpeedOverGroundMph = SpeedOverGround;
				ret.DistanceFeet = ret.DistanceFeetNoTimeCorrection = DistanceFeet;
				ret.Status = GpsLinkStatus.Interpolated;
				ret.DateAndTime = DateAndTime;
				ret.DifferentialStationID = DifferentialStationID;
				ret.ElevationMeters = ElevationMeters;
				ret.NewGPSFormat = true;
			}
			return ret;
		}
		/// <summary>
		/// Packs decimal degrees as degrees times 100 plus decimal minutes, keeping the sign.
		/// Example: -81.5 gives 81 degrees and 30 minutes, so -8130.
		/// </summary>
		private static double DecimalDegreesToCoordinate(double decimaldegrees)
		{
			int degrees = (int)Math.Abs(Math.Truncate(decimaldegrees));
			double modmin = (Math.Abs(decimaldegrees) - degrees) * 60;
			return (decimaldegrees < 0 ? -1 : 1) * (degrees * 100 + modmin);
		}

	}
}
