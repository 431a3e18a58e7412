/*
 * Finds stretches of a profile section whose continuous IRI is below a fixed threshold given at
 * construction. Analyze rejects a file with fewer points than one base length and marks leave-outs
 * with the base length as extension. It then runs the continuous IRI filter and collects the runs
 * of output that fall below the threshold. Unlike the high-roughness check, no overall pass takes
 * place, so the threshold does not depend on the profile.
 */
using Microsoft.Extensions.Logging;
using ZaldaTix.Common.Analyses.RQ;
using System;
using System.Collections.ObjectModel;
using System.Data;
using LORDATIX.Profiles;
using LORDATIX.Units;

namespace ZaldaTix.Common.Analyses.Screener
{
    public class LowRoughnessAnalyzer
    {
        private float Baselength { get; }
        /// <summary>
        /// The same threshold goes to the continuous filter and to the scan in FindLowRoughness,
        /// where it is compared with output in in/mi.
        /// </summary>
        private float Threshold { get; }

        public LowRoughnessAnalyzer(float baselength, float threshold)
        {
            Baselength = baselength;
            Threshold = threshold;
        }

        public LowRoughnessResult Analyze(DataFile file, Section section, float[] elevation)
        {
            float sampleInterval = file.SampleInterval.GetValue(eUnit.Feet);

            // As in HighRoughnessAnalyzer, the file's total point count is compared with the base
            // length in samples. Equality counts as too short.
            if (Baselength / sampleInterval >= file.NumPoints.GetValue())
            {
                return new LowRoughnessResult(LowRoughnessResultCode.ProfileTooShort, Array.Empty<Segment2>());
            }

            // Analyze continuous roughness
            ResultsContinuous resultsContinuous;
            int[] exclusionFlags = Utils.MarkLeaveOutsForAnalysis(file, section.StartIndex, section.StopIndex, Baselength);
            resultsContinuous = AnalyzeContinuousRoughness(sampleInterval, section.StartIndex, elevation, exclusionFlags);
           
            LowRoughnessResult result;
            // A null from the continuous filter is the only failure signal. A success may still
            // carry no locations.
            if (resultsContinuous == null)
            {
                result = new LowRoughnessResult(LowRoughnessResultCode.Failed, Array.Empty<Segment2>());
            }
            else
            {
                Collection<Segment2> locations = FindLowRoughness(resultsContinuous.OutputCropped.GetValues(eUnit.InchesPerMile), Threshold);
                result = new LowRoughnessResult(LowRoughnessResultCode.Success, locations);
            }

            return result;
        }

        private ResultsContinuous AnalyzeContinuousRoughness(float sampleInterval, int locationOffset, float[] elevation, int[] exclusionFlags)
        {
            var filter = new FilterContinuous()
            {
                LocationOffset = locationOffset,
                SegmentLength = Baselength,
                RQIndex = RideQualityIndex.IRI,
                SampleInterval = sampleInterval,
                Threshold = Threshold,
                Use250Filter = true
            };

            return filter.RunFilter(elevation, exclusionFlags);
        }

        /// <summary>
        /// Consecutive samples strictly below the threshold form one segment with inclusive ends.
        /// For example, [5, 0.00001, 0.00001, 5] with the constructor's threshold gives segment (1,
        /// 2).
        /// </summary>
        private static Collection<Segment2> FindLowRoughness(float[] data, float threshold)
        {
            Segment2 location;
            var locations = new Collection<Segment2>();

            var detectLocation = (-1, -1);
            for (var i = 0; i < data.Length; i++)
            {
                if (data[i] < threshold)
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

            // Handle case where low roughness goes all the way to the end of profile
            if (detectLocation.Item1 != -1)
            {
                location = new Segment2(detectLocation.Item1, detectLocation.Item2);
                locations.Add(location);
            }

            return locations;
        }
    }
}
