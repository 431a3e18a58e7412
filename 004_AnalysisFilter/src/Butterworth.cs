/*
 * Filters sampled profiles offline. The LowPass and HighPass routines each apply a first-order and
 * a second-order recurrence once in each direction over the array, so the delay of each forward
 * pass is offset by its reverse pass. Cutoff and interval enter only as a ratio, so they must
 * share units. The BandPass overloads run the high-pass before the low-pass. The Copy overloads
 * filter a new array, while the ref overloads overwrite the caller's array, and the three-segment
 * overloads join pre, coll and post, filter them as one array and split the result back.
 */
using System;
using System.Collections.Generic;

namespace Analysis.Filter
{
    public class Butterworth
    {
        /// <summary>
        /// Argument order matters: longcutoff drives the high-pass stage and shortcutoff the
        /// low-pass stage. The input array is left as it is and a new array is returned.
        /// </summary>
        public static double[] BandPass(double shortcutoff, double longcutoff, double interval,  double[] profile)
        {
            double[] longWavesRemoved = HighPassCopy(longcutoff, interval, profile);
            return LowPassCopy(shortcutoff, interval, longWavesRemoved);
        }

        /// <summary>
        /// Overwrites profile in place. Either stage leaves the array as it is when its own guard
        /// returns early.
        /// </summary>
        public static void BandPass(double hpCutoff, double lpCutoff, double interval,   ref double[] profile)
        {
            HighPass(hpCutoff, interval, ref profile);
            LowPass(lpCutoff, interval, ref profile);
        }

        /// <summary>
        /// Filtering the joined array means the edges of coll are computed with pre and post
        /// samples around them, not at the array ends where the recurrences are seeded. Example:
        /// lengths 3, 10 and 3 filter a 16-sample array, and collOut takes indices 3 to 12.
        /// </summary>
        public static void HighPassCopy(double cutoff, double interval, double[] pre, double[] coll, double[] post, out double[] preOut, out double[] collOut, out double[] postOut)
        {
            double[] profileMerged = new double[pre.Length + coll.Length + post.Length];
            Array.Copy(pre, profileMerged, pre.Length);
            Array.Copy(coll, 0, profileMerged, pre.Length, coll.Length);
            Array.Copy(post, 0, profileMerged, pre.Length + coll.Length, post.Length);

            HighPass(cutoff, interval, ref profileMerged);

            preOut = new double[pre.Length];
            collOut = new double[coll.Length];
            postOut = new double[post.Length];

            Array.Copy(profileMerged, 0, preOut, 0, preOut.Length);
            Array.Copy(profileMerged, pre.Length, collOut, 0, collOut.Length);
            Array.Copy(profileMerged, pre.Length + coll.Length, postOut, 0, postOut.Length);
        }

        public static double[] HighPassCopy(double cutoff, double interval,  double[] profile)
        {
            double[] profileCopy = new double[profile.Length];
            profile.CopyTo(profileCopy, 0);

            HighPass(cutoff, interval,  ref profileCopy);
            return profileCopy;
        }

        public static void HighPass(double cutoff, double interval,  ref double[] profile)
        {
            //calc original cutoff
            double fcOrig = Math.Pow(Math.Sqrt(2) - 1, -1.0 / 6) * cutoff;
            // (√2−1)^(−1/6) ≈ 1.158, so fcOrig ≈ 1.158·cutoff, and filtering is skipped when
            // cutoff ≤ about 2.316·interval or the array is empty. In both cases profile is
            // returned untouched.
            double tempFilter = 2 * interval * Math.Pow(Math.Sqrt(2) - 1, -1.0 / 6);
            if (cutoff <= tempFilter || profile.Length == 0)
            {
                return;
            }

            //create intermediate values
            double ee = 1 / (Math.Tan(Math.PI * interval / fcOrig));
            double eSquared = Math.Pow(ee, 2.0);
            //pre+copy values
            double prePa = ee;
            double prePco = -ee;
            double preNo = 1.0 + ee;
            double preNq = 1.0 - ee;
            //coll+post values
            double colPa = eSquared;
            double colPco = -2.0 * eSquared;
            double colPe = eSquared;
            double colNo = 1.0 + ee + eSquared;
            double colNq = 2.0 - 2.0 * eSquared;
            double colNs = 1.0 - ee + eSquared;
            //temp variables
            double temp, prev, next;

            //forwards pre
            prev = profile[0];
            // The first sample is forced to zero and serves as the first output of this pass.
            profile[0] = 0;
            for (int i = 1; i < profile.Length; i++)
            {
                temp = profile[i];
                profile[i] = 1.0 / preNo * (prePa * temp + prePco * prev - preNq * profile[i - 1]);
                prev = temp;
                temp = profile[i];
            }

            //backwards coll
            next = profile[profile.Length - 1];
            // The second-order loop needs two outputs on its far side, so the last sample is
            // zeroed and the one before it is seeded with a first-order step before the loop
            // starts at Length−3.
            profile[profile.Length - 1] = 0.0;

            prev = profile[profile.Length - 2];
            profile[profile.Length - 2] = 1.0 / preNo * (prePa * prev + prePco * next);
            for (int i = profile.Length - 3; i >= 0; i--)
            {
                temp = profile[i];
                profile[i] = 1.0 / colNo * (colPa * temp + colPco * prev + colPe * next - colNq * profile[i + 1] - colNs * profile[i + 2]);
                next = prev;
                prev = temp;
                temp = profile[i];
            }

            //forwards post
            prev = profile[profile.Length - 1];
            profile[profile.Length - 1] = 0.0;
            for (int i = profile.Length - 2; i >= 0; i--)
            {
                temp = profile[i];
                profile[i] = 1.0 / preNo * (prePa * temp + prePco * prev - preNq * profile[i + 1]);
                prev = temp;
                temp = profile[i];
            }

            //backwards copy
            next = profile[0];
            profile[0] = 0.0;
            prev = profile[1];
            profile[1] = 1.0 / preNo * (prePa * prev + prePco * next);
            for (int i = 2; i < profile.Length; i++)
            {
                temp = profile[i];
                profile[i] = 1.0 / colNo * (colPa * temp + colPco * prev + colPe * next - colNq * profile[i - 1] - colNs * profile[i - 2]);
                next = prev;
                prev = temp;
                temp = profile[i];
            }
        }

        /// <summary>
        /// Builds four new arrays instead of working in place, so no prev/next bookkeeping is
        /// needed. When the guard returns early, the caller gets its own array back, not a copy.
        /// </summary>
        public static float[] HighPassCopy(double cutoff, double interval, float[] profile)
        {

            //calc original cutoff
            float fcOrig = (float)(Math.Pow(Math.Sqrt(2) - 1, -1.0 / 6) * cutoff);
            float tempFilter = (float)(2 * interval * Math.Pow(Math.Sqrt(2) - 1, -1.0 / 6));
            if (cutoff <= tempFilter)
            {
                return profile;
            }

            //create intermediate values
            float ee = (float)(1 / (Math.Tan(Math.PI * interval / fcOrig)));
            float eSquared = (float)Math.Pow(ee, 2.0);
            //pre+copy values
            float prePa = ee;
            float prePco = -ee;
            float preNo = 1 + ee;
            float preNq = 1.0f - ee;
            //coll+post values
            float colPa = eSquared;
            float colPco = -2 * eSquared;
            float colPe = eSquared;
            float colNo = 1 + ee + eSquared;
            float colNq = 2 - 2 * eSquared;
            float colNs = 1.0f - ee + eSquared;

            float[] p1 = new float[profile.Length];
            p1[0] = 0;
            for (int i = 1; i < p1.Length; i++)
            {
                p1[i] = 1.0f / preNo * (prePa * profile[i] + prePco * profile[i - 1] - preNq * p1[i - 1]);
            }

            // p2 runs end to start over p1, p3 end to start over p2, and p4 start to end over p3,
            // the same directions as the in-place passes of the double overload.
            float[] p2 = new float[profile.Length];
            p2[p2.Length - 1] = 0;
            p2[p2.Length - 2] = 1.0f / preNo * (prePa * p1[p1.Length - 2] + prePco * p1[p1.Length - 1]);

            for (int i = p2.Length - 3; i >= 0; i--)
            {
                p2[i] = 1.0f / colNo * (colPa * p1[i] + colPco * p1[i + 1] + colPe * p1[i + 2] - colNq * p2[i + 1] - colNs * p2[i + 2]);
            }

            float[] p3 = new float[profile.Length];
            p3[p3.Length - 1] = 0;
            for (int i = p3.Length - 2; i >= 0; i--)
            {
                p3[i] = 1.0f / preNo * (prePa * p2[i] + prePco * p2[i + 1] - preNq * p3[i + 1]);
            }

            float[] p4 = new float[profile.Length];
            p4[0] = 0;
            p4[1] = 1.0f / preNo * (prePa * p3[1] + prePco * p3[0]);

            for (int i = 2; i < p4.Length; i++)
            {
                p4[i] = 1.0f / colNo * (colPa * p3[i] + colPco * p3[i - 1] + colPe * p3[i - 2] - colNq * p4[i - 1] - colNs * p4[i - 2]);
            }

            return p4;
        }

        /// <summary>
        /// Uses the same join, filter and split scheme as the three-segment HighPassCopy, but with
        /// LowPass.
        /// </summary>
        public static void LowPass(double cutoff, double interval, double[] pre, double[] coll, double[] post, out double[] preOut, out double[] collOut, out double[] postOut)
        {
            double[] profileMerged = new double[pre.Length + coll.Length + post.Length];
            Array.Copy(pre, profileMerged, pre.Length);
            Array.Copy(coll, 0, profileMerged, pre.Length, coll.Length);
            Array.Copy(post, 0, profileMerged, pre.Length + coll.Length, post.Length);

            LowPass(cutoff, interval, ref profileMerged);

            preOut = new double[pre.Length];
            collOut = new double[coll.Length];
            postOut = new double[post.Length];

            Array.Copy(profileMerged, 0, preOut, 0, preOut.Length);
            Array.Copy(profileMerged, pre.Length, collOut, 0, collOut.Length);
            Array.Copy(profileMerged, pre.Length + coll.Length, postOut, 0, postOut.Length);
        }

        /// <summary>
        /// Each float is widened into a new double array before filtering, so the input stays
        /// unchanged.
        /// </summary>
        public static double[] LowPassCopy(double cutoff, double interval,  float[] profile)
        {
            double[] profileCopy = new double[profile.Length];
            profile.CopyTo(profileCopy, 0);

            LowPass(cutoff, interval, ref profileCopy);
            return profileCopy;
        }

        public static double[] LowPassCopy(double cutoff, double interval,  double[] profile)
        {
            double[] profileCopy = new double[profile.Length];
            profile.CopyTo(profileCopy, 0);

            LowPass(cutoff, interval, ref profileCopy);
            return profileCopy;
        }
        public static void LowPass(double cutoff, double interval, ref double[] profile)
        {
            // Arrays with fewer than four samples come back unchanged.
            if (profile.Length < 4)
            {
                // not enough data
                return;
            }

            //calc original cutoff
            double fcOrig = Math.Pow(Math.Sqrt(2.0) - 1, 1.0 / 6.0) * cutoff;
            // Here fcOrig ≈ 0.863·cutoff. At cutoff = tempFilter, fcOrig is 2·interval and the
            // tangent angle reaches π/2, so the guard keeps the angle below π/2 and ee positive.
            double tempFilter = 2.0 * interval * Math.Pow(Math.Sqrt(2) - 1, -1.0 / 6);
            if (cutoff <= tempFilter)
            {
                return;
            }

            //create intermediate values
            double ee = 1.0 / (Math.Tan(Math.PI * interval / fcOrig));
            // Example: interval 1 and cutoff 10 give fcOrig ≈ 8.63, tan(π/8.63) ≈ 0.381 and ee ≈
            // 2.63.
            double eSquared = Math.Pow(ee, 2.0);
            //pre+copy values
            double prePa = 1, prePb = 1;

            // First-order step: y[i] = (x[i] + x[i−1] − (1−ee)·y[i−1])/(1+ee). A constant c gives
            // (2c − (1−ee)c)/(1+ee) = c, and the 1, 2, 1 second-order weights keep a constant the
            // same way.
            double preNo = 1 + ee;
            double preNq = 1 - ee;
            //coll+post values
            double colPa = 1, colPb = 2, colPc = 1;

            double colNo = 1 + ee + eSquared;
            double colNq = 2.0 - 2.0 * eSquared;
            double colNs = 1.0 - ee + eSquared;
            //temp variables
            double temp, prev, next;


            //forwards pre
            prev = profile[0];
            // profile[0] is not changed by this pass and acts as its own output.
            for (int i = 1; i < profile.Length; i++)
            {
                temp = profile[i];
                profile[i] = 1.0 / preNo * (prePa * temp + prePb * prev - preNq * profile[i - 1]);
                prev = temp;
                temp = profile[i];
            }

            //backwards coll
            next = profile[profile.Length - 1];
            prev = profile[profile.Length - 2];
            // The seed takes the last sample as its own output. With y[n−1] = x[n−1], the
            // first-order step reduces to (x[n−2] + ee·x[n−1])/(1+ee), and the prePb − preNq term
            // supplies the ee.
            profile[profile.Length - 2] = 1 / preNo * (prePa * prev + (prePb - preNq) * next);
            for (int i = profile.Length - 3; i >= 0; i--)
            {
                temp = profile[i];
                profile[i] = 1 / colNo * (colPa * temp + colPb * prev + colPc * next - colNq * profile[i + 1] - colNs * profile[i + 2]);
                next = prev;
                prev = temp;
                temp = profile[i];
            }

            //forwards post
            prev = profile[profile.Length - 1];
            // Walks end to start and leaves the last sample as it is.
            for (int i = profile.Length - 2; i >= 0; i--)
            {
                temp = profile[i];
                profile[i] = 1 / preNo * (prePa * temp + prePb * prev - preNq * profile[i + 1]);
                prev = temp;
                temp = profile[i];
            }

            //backwards copy
            next = profile[0];
            prev = profile[1];
            // Seeded from profile[0], which this pass leaves unchanged, before the second-order
            // loop starts at index 2.
            profile[1] = 1.0 / preNo * (prePa * prev + prePb * next - preNq * profile[0]);
            for (int i = 2; i < profile.Length; i++)
            {
                temp = profile[i];
                profile[i] = 1.0 / colNo * (colPa * temp + colPb * prev + colPc * next - colNq * profile[i - 1] - colNs * profile[i - 2]);
                next = prev;
                prev = temp;
                temp = profile[i];
            }
        }
    }
}
