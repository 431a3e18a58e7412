/*
 * Streams samples through a recursive low-pass: a second-order section with delays wl1_1 and wl2_1
 * feeds a first-order section with delay wwl1_1, and the coefficients come from cl_1 =
 * 1/tan(π·wc/sr). Every filtering method shares and advances that state and nothing resets it, and
 * InitializeFilter can pre-load it with a ramp. With numerators 1, 2, 1 and 1, 1, a constant input
 * settles to the same constant.
 */
using System;
using System.Collections.Generic;

namespace Analysis.Filter
{
    public class LowPassLegacy
    {
        private double fill;
        private double y_step;
        private double wc;
        private double wch;
        private double sr;
        private double wl1_1;
        private double wl2_1;
        private double wwl1_1;
        private double wl3_1;
        private double ql_1;
        private double bl1_1;
        private double bl2_1;
        private double wwl2_1;
        private double bbl1_1;
        private double cl_1;
        private double al1_1;
        private double aal1_1;

        /// <summary>
        /// sr is samplespacing as given. wc grows with filter and falls as speed rises.
        /// </summary>
        public LowPassLegacy(double samplespacing, double filter, double speed)
        {
            wc = 1 / (2 * (Math.PI / filter) * (speed * 5280 / 3600));
            sr = samplespacing;
            cl_1 = 1 / Math.Tan(Math.PI * wc / sr);
            wl1_1 = 0;
            wl2_1 = 0;
            wwl1_1 = 0;
            ql_1 = 1 / (1 + cl_1) * (1 / (1 + cl_1 + cl_1 * cl_1));
            al1_1 = 2;
            bl1_1 = (2 - 2 * (cl_1 * cl_1)) / (1 + cl_1 + cl_1 * cl_1);
            bl2_1 = (1 - cl_1 + cl_1 * cl_1) / (1 + cl_1 + cl_1 * cl_1);
            aal1_1 = 1;
            bbl1_1 = (1 - cl_1) / (1 + cl_1);
        }

        /// <summary>
        /// wc = 1/(0.8633841·filter). Example: filter 10 and samplespacing 1 give wc ≈ 0.1158, cl_1
        /// ≈ 2.63 and ql_1 ≈ 0.0262.
        /// </summary>
        public LowPassLegacy(double samplespacing, double filter)
        {

            try
            {
                wc = 1 / (filter * 0.8633841);
                sr = samplespacing;
                cl_1 = 1 / Math.Tan(Math.PI * wc / sr);
                wl1_1 = 0;
                wl2_1 = 0;
                wwl1_1 = 0;
                ql_1 = 1 / (1 + cl_1) * (1 / (1 + cl_1 + cl_1 * cl_1));
                al1_1 = 2;
                bl1_1 = (2 - 2 * (cl_1 * cl_1)) / (1 + cl_1 + cl_1 * cl_1);
                bl2_1 = (1 - cl_1 + cl_1 * cl_1) / (1 + cl_1 + cl_1 * cl_1);
                aal1_1 = 1;
                bbl1_1 = (1 - cl_1) / (1 + cl_1);
            }
            catch (Exception)
            {

            }

        }

        public void InitializeFilter(double startingpoint, double ramplength)
        {
            // Feeds a ramp that starts at 0 and rises by y_step, discarding the outputs. It
            // continues from the current state, and with ramplength 0 nothing runs.
            y_step = startingpoint / ramplength;
            double step = 0;
            for (int I = 0; I < ramplength; I++)
            {
                wl3_1 = step * ql_1 - bl1_1 * wl2_1 - bl2_1 * wl1_1;
                fill = wl3_1 + al1_1 * wl2_1 + wl1_1;
                wl1_1 = wl2_1;
                wl2_1 = wl3_1;
                wwl2_1 = fill - bbl1_1 * wwl1_1;
                fill = wwl2_1 + aal1_1 * wwl1_1;
                wwl1_1 = wwl2_1;
                step = step + y_step;
            }
        }

        public double Filter(double y)
        {
            // Bypasses when wc is zero, negative or NaN.
            if (wc > 0)
            {
                // For a constant y, the second-order stage settles to y/(1+cl_1) and the
                // first-order stage multiplies by (1+cl_1), giving y back.
                wl3_1 = y * ql_1 - bl1_1 * wl2_1 - bl2_1 * wl1_1;
                fill = wl3_1 + al1_1 * wl2_1 + wl1_1;
                wl1_1 = wl2_1;
                wl2_1 = wl3_1;
                wwl2_1 = fill - bbl1_1 * wwl1_1;
                fill = wwl2_1 + aal1_1 * wwl1_1;
                wwl1_1 = wwl2_1;
                return fill;
            }
            else
            {
                return y;
            }
        }


        /// <summary>
        /// This overload has no bypass test. It shares the same state as the double overload.
        /// </summary>
        public float Filter(float y)
        {
            wl3_1 = y * ql_1 - bl1_1 * wl2_1 - bl2_1 * wl1_1;
            fill = wl3_1 + al1_1 * wl2_1 + wl1_1;
            wl1_1 = wl2_1;
            wl2_1 = wl3_1;
            wwl2_1 = fill - bbl1_1 * wwl1_1;
            fill = wwl2_1 + aal1_1 * wwl1_1;
            wwl1_1 = wwl2_1;
            return (float)fill;
        }



        public void ForwardFilter(ref double[] y)
        {
            for (int I = 0; I < y.Length; I++)
            {
                wl3_1 = y[I] * ql_1 - bl1_1 * wl2_1 - bl2_1 * wl1_1;
                fill = wl3_1 + al1_1 * wl2_1 + wl1_1;
                wl1_1 = wl2_1;
                wl2_1 = wl3_1;
                wwl2_1 = fill - bbl1_1 * wwl1_1;
                fill = wwl2_1 + aal1_1 * wwl1_1;
                wwl1_1 = wwl2_1;
                y[I] = fill;
            }

        }

        /// <summary>
        /// Filters the caller's array in place and returns that same reference.
        /// </summary>
        public double[] ForwardFilter(double[] y)
        {
            for (int I = 0; I < y.Length; I++)
            {
                wl3_1 = y[I] * ql_1 - bl1_1 * wl2_1 - bl2_1 * wl1_1;
                fill = wl3_1 + al1_1 * wl2_1 + wl1_1;
                wl1_1 = wl2_1;
                wl2_1 = wl3_1;
                wwl2_1 = fill - bbl1_1 * wwl1_1;
                fill = wwl2_1 + aal1_1 * wwl1_1;
                wwl1_1 = wwl2_1;
                y[I] = fill;
            }
            return y;
        }

        public void ReverseFilter(ref double[] y)
        {

            // Walks from the last index to the first, continuing from whatever state earlier calls
            // left.
            for (int I = y.Length - 1; I > -1; I--)
            {
                wl3_1 = y[I] * ql_1 - bl1_1 * wl2_1 - bl2_1 * wl1_1;
                fill = wl3_1 + al1_1 * wl2_1 + wl1_1;
                wl1_1 = wl2_1;
                wl2_1 = wl3_1;
                wwl2_1 = fill - bbl1_1 * wwl1_1;
                fill = wwl2_1 + aal1_1 * wwl1_1;
                wwl1_1 = wwl2_1;
                y[I] = fill;
            }
        }

        public void ReverseFilter(ref List<double> y)
        {

            for (int I = y.Count - 1; I > -1; I--)
            {
                wl3_1 = y[I] * ql_1 - bl1_1 * wl2_1 - bl2_1 * wl1_1;
                fill = wl3_1 + al1_1 * wl2_1 + wl1_1;
                wl1_1 = wl2_1;
                wl2_1 = wl3_1;
                wwl2_1 = fill - bbl1_1 * wwl1_1;
                fill = wwl2_1 + aal1_1 * wwl1_1;
                wwl1_1 = wwl2_1;
                y[I] = fill;
            }
        }

        public double[] ReverseFilter(double[] y)
        {

            for (int I = y.Length - 1; I > -1; I--)
            {
                wl3_1 = y[I] * ql_1 - bl1_1 * wl2_1 - bl2_1 * wl1_1;
                fill = wl3_1 + al1_1 * wl2_1 + wl1_1;
                wl1_1 = wl2_1;
                wl2_1 = wl3_1;
                wwl2_1 = fill - bbl1_1 * wwl1_1;
                fill = wwl2_1 + aal1_1 * wwl1_1;
                wwl1_1 = wwl2_1;
                y[I] = fill;
            }
            return y;
        }

    }

}
