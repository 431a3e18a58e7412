/*
 * Static smoothing routines over plain arrays. NoiseReduction replaces samples with a short moving
 * average in place. SavitzkyGolay fits a straight line by least squares to the points in a window
 * around each x and evaluates the line there. PavementContrastTrim runs four clipping passes that
 * pull samples lying more than a noise level below or above a local reference back to that
 * reference, first with a wide window and then with a narrow one.
 */
using Analysis.Filter;
using Analysis.Statistics;
using System;
using System.Collections.Generic;
using System.Linq;

namespace Analysis.RTP
{
    public class Smooth
    {
        /// <summary>
        /// Moving average noise reduction over <paramref name="severity"/> samples, applied in place.
        /// </summary>
        internal static void NoiseReduction(ref double[] src, int severity = 1)
        {
            // The loop starts at index 1, so src[0] is never changed. The window runs from i −
            // severity to i + severity − 1, and the earlier indices already hold averaged values.
            // With severity 1, src[i] becomes the mean of the new src[i − 1] and the old src[i].
            // With severity 0 the window is empty and the result is 0/0.
            for (int i = 1; i < src.Length; i++)
            {
                int s1 = (i - severity > 0) ? i - severity : 0;
                int s2 = (i + severity < src.Length) ? i + severity : src.Length;
                double sum = 0;

                for (int ii = s1; ii < s2; ++ii)
                {
                    sum += src[ii];
                }

                src[i] = sum / (s2 - s1);
            }
        }

        public static void SavitzkyGolay(double windowSeconds, double[] xin, double[] yin, out double[] yout)
        {
            var first = xin.First();
            var last = xin.Last();
            var halfWindow = windowSeconds / 2;

            int size = yin.Length;

            yout = new double[size];

            // t0 only moves forward, which relies on xin being ascending; it ends on the last
            // index found before the current window start.
            int t0 = 0;

            for (int i = 0; i < size; ++i)
            {
                // The window is centred on xin[i]: windowSeconds 1 at x = 5 covers 4.5 to 5.5
                // inclusive.
                var windowStart = xin[i] - halfWindow;
                var windowEnd = windowStart + windowSeconds;

                // Points are grouped by x cast to float, so readings that share an x after that
                // rounding are averaged into one point before fitting.
                Dictionary<float, List<float>> avgng = new Dictionary<float, List<float>>();

                for (int ii = t0; ii < xin.Length; ++ii)
                {
                    var cur = xin[ii];
                    if (cur < windowStart)
                    {
                        t0 = ii; // speed up to the first value
                    }
                    else if (cur >= windowStart && cur <= windowEnd)
                    {
                        if (!double.IsNaN(yin[ii]))
                        {
                            if (!avgng.ContainsKey((float)xin[ii]))
                            {
                                avgng.Add((float)xin[ii], new List<float>());
                            }
                            avgng[(float)xin[ii]].Add((float)yin[ii]);
                        }
                        else
                        {
                            Console.WriteLine("NaN");
                        }
                    }
                    else if (cur >= windowEnd)
                    {
                        // A point exactly at windowEnd was taken by the branch above, so this
                        // break fires only past the window.
                        break;
                    }
                }

                // The fit needs more than 3 distinct x values; otherwise the input sample is
                // copied unchanged.
                if (avgng.Keys.Count > 3)
                {
                    var windowX = avgng.Keys.ToArray();
                    var windowY = new float[windowX.Length]; // float so we can average
                    for (int ii = 0; ii < windowX.Length; ++ii)
                    {
                        windowY[ii] = avgng[windowX[ii]].Average();
                    }
                    // The command returns the Polynomial coefficients of best fit and there will be DEGREE+1 of them
                    var coefficients = PolynomialLeastSquares.FindPolynomialLeastSquaresFit(windowX, windowY, 1); // Slope
                    double soln = 0;
                    var val = xin[i];  // This is the "actual" x
                    // The line is evaluated as the sum of coefficients[k]·x^k at the sample's own
                    // x.
                    for (int ii = 0; ii < coefficients.Count; ++ii)
                    {
                        soln += coefficients[ii] * Math.Pow(val, ii);
                    }
                    yout[i] = soln;
                }
                else
                {
                    yout[i] = yin[i];
                }
            }
        }

        public static double[] PavementContrastTrim(double[] pre)
        {
            float noiseLevel02 = 1.0f;
            int window02 = 2000;
            float noiseLevel05 = 0.2f;
            int small = 32;
            int smallOffset = 150;
            int sl_avg = 4;
            // The passes run innermost first: negative then positive clipping with noise 1.0,
            // window 2000 and median spacing 150, then positive then negative with noise 0.2,
            // window 32 and spacing 4.
            return PavementContrastTrimNeg(PavementContrastTrimPos(PavementContrastTrimPos(
                 PavementContrastTrimNeg(pre, noiseLevel02, window02, smallOffset)
                , noiseLevel02, window02, smallOffset)
                , noiseLevel05, small, sl_avg)
                , noiseLevel05, small, sl_avg);
        }

        private static double[] PavementContrastTrimNeg(double[] pre, float noiseLevel, int window, int avg)
        {
            int pre0 = 0;
            int postRel = pre.Length;
            int count = pre.Length;

            double[] post = new double[count];
            double[] average = new double[count];

            // end works out to count − window − avg, since postRel is the length. Only indices
            // from start to end − 1 are clipped: with window 2000, avg 150 and 10000 samples that
            // is 2150 to 7849. An array shorter than 2·(window + avg) comes back unchanged.
            int start = Math.Max(window + avg, pre0);
            int end = Math.Min(count - window - avg, postRel < pre0 ? count : postRel);

            for (int i = 0; i < count; ++i)
            {
                // The reference at i is the median of three samples avg apart. Outside the open
                // range (start, end) it is held at pre[start] or pre[end], or at pre[i] when
                // neither index is valid.
                if (i > avg && i < count - avg && i > start && i < end)
                {
                    var tmp = new double[] { pre[i + avg], pre[i], pre[i - avg] };
                    Array.Sort(tmp);
                    average[i] = tmp[1];
                }
                else if (i <= start && start < count)
                {
                    average[i] = pre[start];
                }
                else if (end >= 0 && end < pre.Length)
                {
                    average[i] = pre[end];
                }
                else
                {
                    average[i] = pre[i];
                }
            }

            for (int i = 0; i < count; ++i)
            {
                if (i < start || i >= end)  // Ignore beginning and ending data points
                {
                    post[i] = pre[i];
                }
                else
                {
                    // i ± window stays in range because i is at least window + avg and below count
                    // − window − avg.
                    var later = average[i + window];
                    var before = average[i - window];
                    var sample = pre[i];
                    var avgN = (later + before) / 2;

                    var avgMinusNoise = avgN - noiseLevel;

                    // A sample more than noiseLevel below the mean of the two references is
                    // replaced by that mean. References 10 and 12 give 11, so with noise 1.0 a
                    // sample of 9.5 becomes 11 and 10.2 stays. Every result passes through float,
                    // so kept samples are also reduced to single precision.
                    post[i] = (float)((sample < avgMinusNoise) ? avgN : sample);
                }
            }
            return post;
        }

        /// <summary>
        /// This mirrors PavementContrastTrimNeg, with the same reference and range, but replaces
        /// samples lying more than noiseLevel above the reference mean.
        /// </summary>
        private static double[] PavementContrastTrimPos(double[] pre, float noiseLevel, int window, int avg)
        {
            int pre0 = 0;
            int postRel = pre.Length;
            int count = pre.Length;

            double[] post = new double[count];
            double[] average = new double[count];

            int start = Math.Max(window + avg, pre0);
            int end = Math.Min(count - window - avg, postRel < pre0 ? count : postRel);

            for (int i = 0; i < count; ++i)
            {
                if (i > avg && i < count - avg && i > start && i < end)
                {
                    var tmp = new double[] { pre[i + avg], pre[i], pre[i - avg] };
                    Array.Sort(tmp);
                    average[i] = tmp[1];
                }
                else if (i <= start && start < count)
                {
                    average[i] = pre[start];
                }
                else if (end >= 0 && end < pre.Length)
                {
                    average[i] = pre[end];
                }
                else
                {
                    average[i] = pre[i];
                }
            }

            for (int i = 0; i < count; ++i)
            {
                if (i < start || i >= end)  // Ignore beginning and ending data points
                {
                    post[i] = pre[i];
                }
                else
                {
                    var later = average[i + window];
                    var before = average[i - window];
                    var sample = pre[i];
                    var avgN = (later + before) / 2;

                    var avgPlusNoise = avgN + noiseLevel;

                    // References 10 and 12 with noise 0.2 give a threshold of 11.2: a sample of
                    // 11.5 becomes 11, and 11.1 stays.
                    post[i] = (float)((sample > avgPlusNoise) ? avgN : sample);
                }
            }
            return post;
        }
    }
}
