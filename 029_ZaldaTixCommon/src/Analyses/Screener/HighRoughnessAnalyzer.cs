/*
 * Finds stretches of a profile section whose continuous IRI is unusually high compared with the
 * section's own overall IRI. Analyze first rejects profiles shorter than one base length. It then
 * computes overall IRI with leave-outs excluded and sets the threshold to five times that value.
 * Next it runs a continuous IRI filter over segments of the base length and collects the runs of
 * output above the threshold. A failed overall pass skips the continuous pass and returns Failed.
 */
using Microsoft.Extensions.Logging;
using ZaldaTix.Common.Analyses.RQ;
using System;
using System.Collections.ObjectModel;
using LORDATIX.Profiles;
using LORDATIX.Units;

namespace ZaldaTix.Common.Analyses.Screener
{
    public class HighRoughnessAnalyzer
    {
        /// <summary>
        /// The base length serves both as the continuous filter's segment length and as the
        /// extension given to leave-out marking.
        /// </summary>
        private float Baselength { get; }

        public HighRoughnessAnalyzer(float baselength)
        {
            Baselength = baselength;
        }

        /// <summary>
        /// The result code separates a profile that is too short, a filter failure and a success.
        /// Only a success carries locations.
        /// </summary>
        public HighRoughnessResult Analyze(DataFile file, Section section, float[] elevation)
        {
            float sampleInterval = file.SampleInterval.GetValue(eUnit.Feet);

            // The check uses the whole file's point count, not the section length. With a base
            // length of 7.62 and an interval of 0.25, the ratio is 30.48, so a file of 30 points
            // is rejected.
            if (Baselength / sampleInterval >= file.NumPoints.GetValue())
            {
                return new HighRoughnessResult(HighRoughnessResultCode.ProfileTooShort, Array.Empty<Segment2>());
            }

            // Analyze overall roughness
            ResultsContinuous resultsContinuous = null;
            // NaN is kept only when the overall pass fails, and in that case the threshold is
            // never used.
            float threshold = float.NaN;
            // The overall pass marks leave-outs with an extension of 0. The continuous pass below
            // marks them again using the base length.
            int[] exclusionFlags = Utils.MarkLeaveOutsForAnalysis(file, section.StartIndex, section.StopIndex, 0);

            ResultsFull resultsFull = AnalyzeOverallRoughness(sampleInterval, elevation, exclusionFlags);
            if (resultsFull != null)
            {
                // For an overall IRI of 100 in/mi, the threshold is 500 in/mi. It is in in/mi to
                // match the units read from OutputCropped later.
                threshold = resultsFull.Statistic.GetValue(eUnit.InchesPerMile) * 5;

                // Analyze continuous roughness
                exclusionFlags = Utils.MarkLeaveOutsForAnalysis(file, section.StartIndex, section.StopIndex, Baselength);
                resultsContinuous = AnalyzeContinuousRoughness(threshold, sampleInterval, section.StartIndex, elevation, exclusionFlags); ;
            }
           
            HighRoughnessResult result;
            if (resultsContinuous == null)
            {
                result = new HighRoughnessResult(HighRoughnessResultCode.Failed, Array.Empty<Segment2>());
            }
            else
            {
                // The locations index the cropped continuous output, and a run must exceed the
                // threshold strictly.
                Collection<Segment2> locations = FindHighRoughness(resultsContinuous.OutputCropped.GetValues(eUnit.InchesPerMile), threshold);
                result = new HighRoughnessResult(HighRoughnessResultCode.Success, locations);
            }

            return result;
        }

        /// <summary>
        /// locationOffset is the section start, so the filter can relate its output to positions in
        /// the whole profile.
        /// </summary>
        private ResultsContinuous AnalyzeContinuousRoughness(float threshold, float sampleInterval, int locationOffset, float[] elevation,int[] exclusionFlags)
        {
            var filter = new FilterContinuous()
            {
                LocationOffset = locationOffset,
                SegmentLength = Baselength,
                RQIndex = RideQualityIndex.IRI,
                SampleInterval = sampleInterval,
                Threshold = threshold,
                Use250Filter = true
            };

            return filter.RunFilter(elevation, exclusionFlags);
        }

        /// <summary>
        /// Static because it depends only on its arguments. A null return is what Analyze treats as
        /// failure.
        /// </summary>
        private static ResultsFull AnalyzeOverallRoughness(float sampleInterval, float[] elevation, int[] exclusionFlags)
        {
            var filter = new FilterFull()
            {
                ExcludeLeaveOuts = true,
                RQIndex = RideQualityIndex.IRI,
                SampleInterval = sampleInterval,
                Use250Filter = true
            };

            return filter.RunFilter(elevation, exclusionFlags);
        }

        /// <summary>
        /// Consecutive samples strictly above the threshold form one segment with inclusive ends,
        /// without widening. For example, [1, 600, 700, 2] with threshold 500 gives one segment (1,
        /// 2).
        /// </summary>
        private static Collection<Segment2> FindHighRoughness(float[] data, float threshold)
        {
            Segment2 location;
            var locations = new Collection<Segment2>();

            var detectLocation = (-1, -1);
            for (var i = 0; i < data.Length; i++)
            {
                if (data[i] > threshold)
                {
                    if (detectLocation.Item1 == -1)
                    {
                        detectLocation = (i, i);
                    }
                    else
                    {
                        detectLocation.Item2++;
                    }
                }
                else if(detectLocation.Item1 != -1)
                {
                    location = new Segment2(detectLocation.Item1, detectLocation.Item2);
                    locations.Add(location);
                    detectLocation = (-1, -1);
                }
            }

            // Handle case where high roughness goes all the way to the end of profile
            if (detectLocation.Item1 != -1)
            {
                location = new Segment2(detectLocation.Item1, detectLocation.Item2);
                locations.Add(location);
            }

            return locations;
        }
    }
}
