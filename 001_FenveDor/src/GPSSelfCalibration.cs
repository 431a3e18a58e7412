/*
 * Combines per-run horizontal calibration results into one factor, and computes those per-run
 * results from GPS points paired with DMI trigger and distance readings. Callers build results
 * with one of the two static GPS methods, add them with Enqueue, then read
 * HorizontalCalibrationFactor or TriggersPerFoot. The only shared state is the list of queued
 * results. Both static methods drop points by speed, DGPS status and trigger window, and require
 * more than 120 remaining points spanning at least 161 m. They then compare a GPS-derived distance
 * with the DMI distance to get a correction ratio: the v1 method measures that distance from
 * coordinates, the v2 method from speed multiplied by elapsed time.
 */
using Analysis.Statistics;
using System;
using System.Collections.Generic;
using System.Linq;
using UnitsLib;


namespace FenveDor
{
    public class GPSSelfCalibration
    {
        /// <summary>
        /// Results are kept in the order they were enqueued, and that order matters because the
        /// ranked average weights later successful results more heavily.
        /// </summary>
        private List<HorizonalCalibrationResult> _results;
        /// <summary>
        /// Filters on each read and keeps enqueue order, so every aggregate below is recomputed
        /// from the current list.
        /// </summary>
        public HorizonalCalibrationResult[] SuccessfulResults => _results.Where(x => x.Result == HorizonalCalibrationState.Successful).ToArray();

        /// <summary>
        /// Divides the combined factor by the divisor that was multiplied in when the factor was
        /// built; a factor of 40 with OriginalDiv 10 gives 4 triggers per foot.
        /// </summary>
        public double TriggersPerFoot(int OriginalDiv)
        {
            return HorizontalCalibrationFactor / OriginalDiv;
        }
        /// <summary>
        /// Blends the distance-weighted and rank-weighted averages 40/60 when both are numbers,
        /// otherwise uses whichever is a number, otherwise 0. For example, weighted 10 and ranked
        /// 12 give 4 + 7.2 = 11.2. With no successful results the weighted average comes back as 0
        /// while the ranked one is NaN, so the result is 0.
        /// </summary>
        public double HorizontalCalibrationFactor
        {
            get
            {
                double weighted = WeightedHorizontalCalibrationFactor;
                double ranked = RankedHorizontalCalibrationFactor;


                double ret = 0;
                if (!double.IsNaN(weighted) && !double.IsNaN(ranked))
                {
                    ret = ((weighted * 0.4) + (ranked * 0.6));
                }
                else if (!double.IsNaN(weighted))
                {
                    ret = weighted;
                }
                else if (!double.IsNaN(ranked))
                {
                    ret = ranked;
                }

                ret = Math.Round(ret, 10);

                return ret;
            }
        }
        /// <summary>
        /// Averages the per-result factors, weighting each by its share of the total metres tested.
        /// Results of 100 m at factor 10 and 300 m at factor 12 give 0.25·10 + 0.75·12 = 11.5. With
        /// no successes both loops are skipped and 0 is returned.
        /// </summary>
        private double WeightedHorizontalCalibrationFactor
        {
            get
            {
                HorizonalCalibrationResult[] successes = SuccessfulResults;

                // The total must be complete before the second loop starts, because each weight
                // divides by it.
                double totalDistance = 0;
                foreach (HorizonalCalibrationResult hcr in successes)
                {
                    totalDistance += hcr.MetersTested;
                }

                double weightedAverage = 0;
                foreach (HorizonalCalibrationResult hcr in successes)
                {
                    double weight = hcr.MetersTested / totalDistance;
                    weightedAverage += hcr.HorizontalCalibrationFactor * weight;
                }
                return weightedAverage;
            }
        }

        /// <summary>
        /// With two or more successes, each weight is a power of one half chosen by position, so
        /// later results dominate and the weights sum to 1. For three results the weights are 0.25,
        /// 0.25 and 0.5; for four they are 0.125, 0.125, 0.25 and 0.5.
        /// </summary>
        private double RankedHorizontalCalibrationFactor
        {
            get
            {
                HorizonalCalibrationResult[] successes = SuccessfulResults;

                if (successes.Length == 0)
                {
                    return double.NaN;
                }
                else if (successes.Length == 1)
                {
                    return successes[0].HorizontalCalibrationFactor;
                }
                else
                {
                    //Use rank to calculate average

                    double average = 0;
                    for (int i = 0; i < successes.Length; i++)
                    {
                        // Index 0 uses the same exponent as index 1, which makes the weights add
                        // up to exactly 1 instead of falling short by the smallest term.
                        double weight = Math.Pow(0.5, successes.Length - ((i == 0) ? i + 1 : i));
                        average += successes[i].HorizontalCalibrationFactor * weight;
                    }

                    return average;
                }
            }
        }

        /// <summary>
        /// Accepts results in any state; only Successful ones feed the aggregates.
        /// </summary>
        public void Enqueue(HorizonalCalibrationResult hcr)
        {
            _results.Add(hcr);
        }

        public GPSSelfCalibration()
        {
            _results = new List<HorizonalCalibrationResult>();
        }

        /// <summary>
        /// Returns Horizontal Calibration Factor Results from vehicle using raw GPS-v1 data
        /// </summary>
        public static HorizonalCalibrationResult CalculatedHorizonalCalibrationError_GPSv1(GPSPoint[] values, double horizontalCalibrationFactor, int calibrationDivisor, double samplesPerFoot, double beginTrigger, double endTrigger, double ValidPercent = 5, double MinimumMPH = 5)
        {
            List<GPSPoint> samples = new List<GPSPoint>(values);

            #region Remove points that are too slow or don't have sufficient DGPS quality
            // Widens the accepted trigger window by two feet's worth of triggers on each side and
            // rounds outward. With samplesPerFoot 4, beginTrigger 1000.5 and endTrigger 5000, the
            // window is 992 to 5008.
            double triggerExtra = samplesPerFoot * 2;
            double triggerStart = Math.Floor(beginTrigger - triggerExtra);
            double triggerEnd = Math.Ceiling(endTrigger + triggerExtra);

            // Bad points are collected first and removed afterwards, because a List cannot be
            // modified while foreach is enumerating it.
            List<GPSPoint> badPoints = new List<GPSPoint>();
            foreach (GPSPoint gpsPoint in samples)
            {
                if (gpsPoint.SpeedOverGroundMph < MinimumMPH || gpsPoint.Status != GpsLinkStatus.DGPS || gpsPoint.TriggerSequence < triggerStart || gpsPoint.TriggerSequence > triggerEnd)
                {
                    badPoints.Add(gpsPoint);
                }
            }
            foreach (GPSPoint gpsPoint in badPoints)
            {
                samples.Remove(gpsPoint);
            }
            #endregion

            //Should have more than 120 samples, this is to confirm that too many were not removed above
            //120 samples is example of 2 minutes of samples at 1 Hz.
            if (samples.Count > 120) 
            {
                // Span from the first to the last remaining point along the DMI distance, in
                // metres; it is reported as the metres tested, which the weighted average uses.
                double calibrationDistMeters = (samples.Last().DistanceFeet - samples.First().DistanceFeet) * Conversions.FEET_TO_METERS;

                //We passed minimum sample checks BUT confirm that we pass our minimum distance
                if (calibrationDistMeters < 161)
                {
                    // Factor fields are NaN, but the measured span is kept so callers can see how
                    // short the run was.
                    return new HorizonalCalibrationResult(HorizonalCalibrationState.Invalid_NotLongEnough, double.NaN, double.NaN, double.NaN, calibrationDistMeters);
                }

                #region Calculate Position Factor

                //Calculate distance between points (in m) using Haversine and Vincenty and sum
                decimal distHavSum = 0;
                decimal distVinSum = 0;
                decimal distLinSum = 0;
                // Compares points 20 samples apart (indices 0–20, 20–40, ...); samples after the
                // last multiple of 20 are not used.
                for (int i = 20; i < samples.Count; i += 20)
                {
                    GPSPoint dmiSampleA = samples[i - 20];
                    GPSPoint dmiSampleB = samples[i];

                    //This is DMI Distance Source (not correct, but we need for some checks)
                    double distLin = (dmiSampleB.DistanceFeet - dmiSampleA.DistanceFeet) * UnitsLib.Conversions.FEET_TO_METERS;

                    // Pairs whose DMI distance is 30 m or more are left out of all three sums, so
                    // the GPS and DMI totals cover the same intervals.
                    if (distLin < 30)
                    {
                        distLinSum += (decimal)distLin;

                        double lat1 = dmiSampleA.LatiudeDecimalDegrees;
                        double long1 = dmiSampleA.LongitudeDecimalDegrees;
                        double lat2 = dmiSampleB.LatiudeDecimalDegrees;
                        double long2 = dmiSampleB.LongitudeDecimalDegrees;
                        double elevation = (dmiSampleA.ElevationMeters + dmiSampleB.ElevationMeters) / 2;

                        double distHav = GpsUtilities.DistanceHaversineMeters(lat1, long1, lat2, long2, elevation);
                        distHavSum += (decimal)distHav;

                        double distVin = GpsUtilities.DistanceVincentyEllipsoidalMeters(lat1, long1, lat2, long2, elevation);
                        distVinSum += (decimal)distVin;
                    }
                }

                //Average of Haversine and Vincenty distances relative to the DMI distance
                double distanceEstimate = Convert.ToDouble((distHavSum + distVinSum) / 2.0m / distLinSum);

                // distanceEstimate is the mean of the Haversine and Vincenty sums divided by the
                // DMI sum; if no pair qualified, that DMI sum is zero and the decimal division
                // throws DivideByZeroException. The band is open at both ends: with the default
                // ValidPercent of 5, only ratios strictly between 0.95 and 1.05 count as
                // Successful.
                double positionFactorMinimum = 1 - (ValidPercent / 100);
                double positionFactorMaximum = 1 + (ValidPercent / 100);
                // A ratio outside the band still gets its factors computed below; it is only
                // flagged Invalid_max_error.
                HorizonalCalibrationState state = (positionFactorMinimum < distanceEstimate && distanceEstimate < positionFactorMaximum) ? state = HorizonalCalibrationState.Successful : state = HorizonalCalibrationState.Invalid_max_error;

                #endregion

                #region Calculate Horizontal Calibration Factor

                //New TPF to use in HCF Calculation

                double distance = endTrigger - beginTrigger;
                // newTriggersPerFoot reduces to samplesPerFoot / distanceEstimate. With
                // samplesPerFoot 4 and a ratio of 1.02, that is about 3.9216 triggers per foot,
                // and with calibrationDivisor 10 the factor is about 39.216.
                double newDistance = (distance / samplesPerFoot) * distanceEstimate;
                double newTriggersPerFoot = distance / newDistance;

                //New DMC to use in HCF Calculation
                double dmc = newTriggersPerFoot * calibrationDivisor;

                #endregion

                // The error field is 1 minus the ratio, so a ratio of 1.02 reports -0.02.
                return new HorizonalCalibrationResult(state, dmc, newTriggersPerFoot, (1 - distanceEstimate), calibrationDistMeters);
            }
            else
            {
                // With too few points, 0 metres tested is reported.
                return new HorizonalCalibrationResult(HorizonalCalibrationState.Invalid_TooFewPoints, double.NaN, double.NaN, double.NaN, 0);
            }
        }

        /// <summary>
        /// Returns Horizontal Calibration Factor Results from vehicle using raw GPS-v2 data
        /// </summary>
        public static HorizonalCalibrationResult CalculatedHorizonalCalibrationError_GPSv2(GPSPoint[] values, double horizontalCalibrationFactor, int calibrationDivisor, double samplesPerFoot, double beginTrigger, double endTrigger, double ValidPercent = 5, double MinimumMPH = 5)
        {
            List<GPSPoint> samples = new List<GPSPoint>(values);

            #region Remove points that are too slow or don't have sufficient DGPS quality

            
            // Filtering here matches the v1 method, so both versions accept the same points.
            double triggerExtra = samplesPerFoot * 2;
            double triggerStart = Math.Floor(beginTrigger - triggerExtra);
            double triggerEnd = Math.Ceiling(endTrigger + triggerExtra);

            List<GPSPoint> badPoints = new List<GPSPoint>();
            foreach (GPSPoint gpsPoint in samples)
            {
                if (gpsPoint.SpeedOverGroundMph < MinimumMPH || gpsPoint.Status != GpsLinkStatus.DGPS || gpsPoint.TriggerSequence < triggerStart || gpsPoint.TriggerSequence > triggerEnd)
                {
                    badPoints.Add(gpsPoint);
                }
            }
            foreach (GPSPoint gpsPoint in badPoints)
            {
                samples.Remove(gpsPoint);
            }

            #endregion

            //Should have more than 120 samples, this is to confirm that too many were not removed above
            //120 samples is example of 2 minutes of samples at 1 Hz.
            if (samples.Count > 120)
            {
                double calibrationDistMeters = (samples.Last().DistanceFeet - samples.First().DistanceFeet) * UnitsLib.Conversions.FEET_TO_METERS;

                //We passed minimum sample checks BUT confirm that we pass our minimum distance
                if (calibrationDistMeters < 161)
                {
                    return new HorizonalCalibrationResult(HorizonalCalibrationState.Invalid_NotLongEnough, double.NaN, double.NaN, double.NaN, calibrationDistMeters);
                }


                #region Calculate Position Factor


                //Calculate distance between points (in m) using time and average speed
                decimal distTimeSum = 0;
                decimal distLinSum = 0;

                // Uses every consecutive pair rather than 20-sample steps.
                for (int i = 1; i < samples.Count; i++)
                {
                    GPSPoint pointA = samples[i - 1];
                    GPSPoint pointB = samples[i];


                    // Only pairs whose speeds differ by less than 0.1 mph are used, so treating
                    // the speed as constant over the interval holds closely.
                    if (Math.Abs(pointA.SpeedOverGroundMph - pointB.SpeedOverGroundMph) < 0.1)
                    {

                        double distLin = ((pointB.DistanceFeet - pointA.DistanceFeet) * UnitsLib.Conversions.FEET_TO_METERS);
                        distLinSum += (decimal)distLin;

                        // Pair distance is the mean speed in m/s times the elapsed seconds. For 30
                        // and 30.05 mph, the mean is 30.025 mph ≈ 13.42 m/s, which over 1 s is
                        // about 13.42 m.
                        double speedInMetersPerSecond = ((pointA.SpeedOverGroundMph + pointB.SpeedOverGroundMph) / 2) * UnitsLib.Conversions.MILES_PER_HOUR_TO_M_PER_SEC;
                        double time = (pointB.DateAndTime - pointA.DateAndTime).TotalSeconds;

                        double distTime = speedInMetersPerSecond * time;
                        distTimeSum += (decimal)distTime;
                    }
                }



                //Ratio of speed based distance to DMI distance
                double distanceEstimate = (double)(distTimeSum / distLinSum);

                // The ratio is speed-based distance over DMI distance; if no pair passed the speed
                // check, distLinSum is zero and the decimal division throws DivideByZeroException.
                // The acceptance band is the same open band as in v1.
                double positionFactorMinimum = 1 - (ValidPercent / 100);
                double positionFactorMaximum = 1 + (ValidPercent / 100);
                HorizonalCalibrationState state = (positionFactorMinimum < distanceEstimate && distanceEstimate < positionFactorMaximum) ? state = HorizonalCalibrationState.Successful : state = HorizonalCalibrationState.Invalid_max_error;
                #endregion

                #region Calculate Horizontal Calibration Factor

                //New TPF to use in HCF Calculation

                double distance = endTrigger - beginTrigger;
                // Same derivation as v1: the result is samplesPerFoot divided by the ratio.
                double newDistance = (distance / samplesPerFoot) * distanceEstimate;
                double newTriggersPerFoot = distance / newDistance;

                //New DMC to use in HCF Calculation
                double dmc = newTriggersPerFoot * calibrationDivisor;

                #endregion

                return new HorizonalCalibrationResult(state, dmc, newTriggersPerFoot, (1 - distanceEstimate), calibrationDistMeters);
            }
            else
            {
                return new HorizonalCalibrationResult(HorizonalCalibrationState.Invalid_TooFewPoints, double.NaN, double.NaN, double.NaN, 0);
            }
        }

        /// <summary>
        /// Not used in GPS Calibration, but kept if needed
        /// </summary>
        private static double CleanAvg(List<double> original, double nstd = 1)
        {
            //Calculate Mean and Stdev
            double Mean = 0, StandardDeviation = 0;
            Analysis.Statistics.StandardDeviation.PopulationStandardDeviation(original.ToArray(), ref Mean, ref StandardDeviation);

            //Use allowed std multiplier to find range of accepted values.
            List<double> filtered = new List<double>();
            double lessThanValues = Mean - (StandardDeviation * nstd);
            double greaterThanValues = Mean + (StandardDeviation * nstd);

            //Filter out values that are not in the allowed range.
            foreach (double value in original)
            {
                if (value > lessThanValues && value < greaterThanValues)
                {
                    filtered.Add(value);
                }
            }

            //Re-calculate the mean with filtered list of speeds.
            return filtered.Average();
        }
    }

}
