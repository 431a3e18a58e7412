/*
 * Fits straight lines to data by least squares and subtracts them from series to remove a trend.
 * The static helpers work directly on arrays. Some fit against implicit positions and some against
 * explicit x values, and the RemoveTrendLine overloads draw a line between the ends of the series
 * instead of fitting one. An instance collects x and y values and computes their sums once, in
 * Initialize, during construction. It exposes the slope, the intercept and the line's values at
 * the first and last x, and Remove subtracts that line. LeastSquareFitMatch chains two instances
 * to detrend a series twice.
 */
using System;
using System.Collections.Generic;
using System.Linq;

namespace Analysis.Statistics
{
    public class TrendLine
    {
        private readonly IList<double> _xAxisValues;
        private readonly IList<double> _yAxisValues;

        /// <summary>
        /// Running totals filled by Initialize; Slope and the other properties are derived from
        /// them, so they are computed only once, at construction.
        /// </summary>
        private int _count;
        private double _xAxisValuesSum;
        private double _xxSum;
        private double _xySum;
        private double _yAxisValuesSum;

        public static void LeastSquareFitMatch(ref double[] Values, double[] PatternX, double[] PatternY)
        {
            // The pattern is fitted on its own x values, and only its slope and intercept are used
            // below.
            TrendLine pattern = new TrendLine(PatternY, PatternX);
            TrendLine values = new TrendLine(Values);

            // Removes the series' own fitted line first. The pattern's line is then subtracted,
            // with the element index as x, so each value loses two lines in turn.
            Values = values.Remove();

            for (int i = 0; i < Values.Length; i++)
                Values[i] -= (pattern.Slope * i + pattern.Intercept);
        }

        public static float[] LeastSquareFit(float[] points)
        {
            // Find linear regression (y = mx + b) for data set, where x = 1,2,3,...
            // Calculated used the Least-Squared method for determining slope (m) and 
            // y-intercept (b)
            ulong ulcount = 0;
            double xysum = 0;
            ulong xxsum = 0;
            double ysum = 0;
            int x;
            for (int i = 0; i < points.Length; i++)
            {
                x = i + 1;
                // ulcount accumulates the sum of x (1+2+...+n), not a count of points. Example:
                // points {2,4,6} give ulcount 6, ysum 12, xxsum 14 and xysum 28.
                ulcount += (ulong) x;
                ysum += (double) points[i];
                xxsum += (ulong) x*(ulong) x;
                xysum += (x * points[i]);
            }
            // For an empty input, the divisions below have zero length, but the result is still an
            // empty array.
            if (ulcount == 0)
            {
                ulcount = 1;
            }

            // With the example sums, m = (28 - 6*12/3) / (14 - 36/3) = 4/2 = 2, and b = (12 -
            // 6*2)/3 = 0.
            double m =
                (xysum - (((double) ulcount*ysum)/(double) points.Length)) /
                ((double) xxsum - (((double) (ulcount*ulcount))/(double) points.Length));
            double b = (ysum - ((double) ulcount*m))/(double) points.Length;

            float[] retValue = new float[points.Length];
            // Calculate new values based on linear regression (y = mx + b),
            // where x = 0,1,2,..., m = slope, and b = y-intercept
            for (int i = 0; i < retValue.Length; i++)
            {
                // The fit used x = i+1 but is applied at x = i, so each residual carries an extra
                // m. In the example, every value becomes 2 (2-0, 4-2, 6-4).
                retValue[i] = (float) ((double) points[i] - ((m*(double) i) + b));
            }

            return retValue;
        }

        public static void LeastSquareSlope(double[] x, double[] y, out double m, out double b)
        {
            // Only the overlapping length of the two arrays is used.
            int count = Math.Min(x.Length, y.Length);

            // Find linear regression (y = mx + b) for data set
            // Calculated used the Least-Squared method for determining slope (m) and 
            // y-intercept (b)
            double sigx = 0.0;
            double sigy = 0.0;
            double sigx2 = 0.0;
            double sigxy = 0.0;
            double xx;

            for (int i = 0; i < count; i++)
            {
                // Positions are measured from x[0], so b is the fitted y at x[0] rather than at
                // zero. Example: x {10,11,12} and y {1,3,5} give xx 0,1,2, m = (13-9)/(5-3) = 2
                // and b = (9-6)/3 = 1.
                xx = x[i] - x[0];
                sigx += xx;
                sigy += y[i];
                sigx2 += (xx*xx);
                sigxy += xx*y[i];
            }

            if (sigx == 0.0)
            {
                sigx = 1.0;
            }

            m = (sigxy - (sigx*sigy/count))/(sigx2 - (sigx*sigx/count));
            b = (sigy - m*sigx)/count;
        }

        public static double[] LeastSquareFit(double[] points, out double m)
        {
            // Find linear regression (y = mx + b) for data set, where x = 1,2,3,...
            // Calculated used the Least-Squared method for determining slope (m) and 
            // y-intercept (b)
            ulong ulcount = 0;
            double xysum = 0;
            ulong xxsum = 0;
            double ysum = 0;
            int x;
            for (int i = 0; i < points.Length; i++)
            {
                x = i + 1;
                ulcount += (ulong) x;
                ysum += points[i];
                xxsum += (ulong) x*(ulong) x; //x * x
                xysum += (x*points[i]);
            }
            if (ulcount == 0)
            {
                ulcount = 1;
            }
            m = (xysum - (ulcount*ysum/points.Length))/(xxsum - (double) ((ulcount*ulcount)/(double) points.Length));
            double b = (ysum - m*ulcount)/points.Length;

            double[] retValue = new double[points.Length];
            // Calculate new values based on linear regression (y = mx + b),
            // where x = 0,1,2,..., m = slope, and b = y-intercept
            for (int i = 0; i < retValue.Length; i++)
            {
                retValue[i] = points[i] - (m*i + b);
            }

            return retValue;
        }


        /// <summary>
        /// Returns only the least-squares slope on the raw x values, over the overlapping length of
        /// the arrays.
        /// </summary>
        public static double CalculateSlope(float[] x, float[] y)
        {
            double sigx = 0.0;
            double sigy = 0.0;
            double sigx2 = 0.0;
            double sigxy = 0.0;
            int count = Math.Min(x.Length, y.Length);

            for (int i = 0; i < count; i++)
            {
                sigx += x[i];
                sigy += y[i];
                sigx2 += (x[i]*x[i]);
                sigxy += x[i]*y[i];
            }

            if (sigx == 0.0 && sigx2 == 0.0)
            {
                sigx = 1.0;
            }

            return (sigxy - (sigx*sigy/count))/(sigx2 - (sigx*sigx/count));
        }

        public static void RemoveTrendLine(ref float[] x, bool average2pts = true)
        {
            double m = 0;
            double b = 0;
            double t0 = 0;
            double tn = 0;

            // With 48 or fewer elements, t0 and tn stay 0, so m is 0 and only x[0] is subtracted
            // from every element.
            if (x.Length > 48)
            {
                // When average2pts is set, each end is the mean of its two outermost samples,
                // which lessens the effect of a single noisy end point.
                t0 = average2pts ? (x[0] + x[1])/2d : x[0];
                tn = average2pts ? (x[x.Length - 01] + x[x.Length - 2])/2d : x[x.Length - 1];
            }

            int nmax = x.Length;

            m = (tn - t0)/(nmax - 1);
            // The line is anchored at the raw first value, not at t0, so x[0] always becomes 0.
            b = x[0];

            for (int i = 0; i < x.Length; i++)
                x[i] -= (float) (m*i + b);
        }

        public static void RemoveTrendLine(ref double[] x)
        {
            double m = 0;
            double b = 0;
            double t0 = 0;
            double tn = 0;

            // Same scheme as the float overload, but the two end points are always averaged.
            if (x.Length > 48)
            {
                t0 = (x[0] + x[1])/2;
                tn = (x[x.Length - 01] + x[x.Length - 2])/2;
            }

            int nmax = x.Length;

            m = (tn - t0)/(nmax - 1);
            b = x[0];

            for (int i = 0; i < x.Length; i++)
                x[i] -= (float) (m*i + b);
        }

        /// <summary>
        /// t0 and tn choose the samples that set the line; tn is an exclusive end, and -1 means the
        /// start or the full length. With more than 48 elements, t0+1 and tn-2 must be valid
        /// indices.
        /// </summary>
        public static void RemoveTrendLine(ref double[] x, out double m, out double b, int t0 = -1, int tn = -1)
        {
            m = 0;
            b = 0;

            if (t0 < 0) t0 = 0;
            if (tn < 0) tn = x.Length;

            double t0v = 0;
            double tnv = 0;

            if (x.Length > 48)
            {
                t0v = (x[t0] + x[t0 + 1])/2;
                tnv = (x[tn - 1] + x[tn - 2])/2;
            }

            int nmax = x.Length;

            // The slope still divides by the full length minus one, whatever range t0 and tn mark,
            // and the line is subtracted from every element, starting at index 0.
            m = (tnv - t0v)/(nmax - 1);
            b = x[t0];

            for (int i = 0; i < x.Length; i++)
                x[i] -= m*i + b;
        }

        /// <summary>
        /// Copies the values and uses each element's index as its x.
        /// </summary>
        public TrendLine(double[] yAxis)
        {
            _yAxisValues = new List<double>(yAxis);
            _xAxisValues = new List<double>(0);
            for (int i = 0; i < _yAxisValues.Count; i++)
                _xAxisValues.Add(i);
            Initialize();
        }

        public TrendLine(float[] yAxis)
        {
            _yAxisValues = new List<double>();
            _xAxisValues = new List<double>();
            for (int i = 0; i < yAxis.Length; i++)
            {
                _yAxisValues.Add(yAxis[i]);
                _xAxisValues.Add(i);
            }
            Initialize();
        }

        /// <summary>
        /// Skips points whose y is NaN and drops their x with them, so xAxis must be at least as
        /// long as yAxis.
        /// </summary>
        public TrendLine(double[] yAxis, double[] xAxis)
        {
            _yAxisValues = new List<double>();
            _xAxisValues = new List<double>();
            for (int i = 0; i < yAxis.Length; i++)
            {
                if (!Double.IsNaN(yAxis[i]))
                {
                    _yAxisValues.Add(yAxis[i]);
                    _xAxisValues.Add(xAxis[i]);
                }
            }
            Initialize();
        }

        /// <summary>
        /// Keeps the caller's lists without copying them; the sums are fixed at construction, but
        /// Remove reads the list at call time.
        /// </summary>
        public TrendLine(List<double> yAxis, List<double> xAxis)
        {
            _yAxisValues = yAxis;
            _xAxisValues = xAxis;
            Initialize();
        }

        public double Slope { get; private set; }
        public double Intercept { get; private set; }
        public double Start { get; private set; }
        public double End { get; private set; }

        /// <summary>
        /// Uses the element index as x, whatever x values the instance was built with, and the line
        /// value is narrowed to float before subtracting.
        /// </summary>
        public double[] Remove()
        {
            double[] retval = new double[_yAxisValues.Count];
            for (int i = 0; i < retval.Length; i++)
            {
                retval[i] = _yAxisValues[i] - (float) (Slope*i + Intercept);
            }

            return retval;
        }

        /// <summary>
        /// Slope must be set before Intercept, Start and End, because all three read it. The empty
        /// case also avoids First() and Last() on an empty list.
        /// </summary>
        private void Initialize()
        {
            _count = _yAxisValues.Count;
            _yAxisValuesSum = _yAxisValues.Sum();
            _xAxisValuesSum = _xAxisValues.Sum();
            _xxSum = 0;
            _xySum = 0;

            for (int i = 0; i < _count; i++)
            {
                _xySum += (_xAxisValues[i]*_yAxisValues[i]);
                _xxSum += (_xAxisValues[i]*_xAxisValues[i]);
            }

            if (_count > 0)
            {
                Slope = CalculateSlope();
                Intercept = CalculateIntercept();
                Start = CalculateStart();
                End = CalculateEnd();
            }
            else
            {
                Slope = 0.0;
                Intercept = 0.0;
                Start = 0.0;
                End = 0.0;
            }
        }

        private double CalculateSlope()
        {
            try
            {
                // The denominator is zero when all x values are equal or there is a single point;
                // the slope is then reported as 0. Example: x {0,1,2} and y {1,3,5} give (3*13 -
                // 3*9)/(3*5 - 9) = 12/6 = 2.
                double denominator = _count*_xxSum - _xAxisValuesSum*_xAxisValuesSum;
                if (denominator == 0.0)
                    return 0.0;
                return ((_count*_xySum - _xAxisValuesSum*_yAxisValuesSum)/
                        denominator);
            }
            catch (DivideByZeroException)
            {
                return 0.0;
            }
        }

        private double CalculateIntercept()
        {
            // With the example above, (9 - 2*3)/3 = 1, so Start is 1 and End is 5.
            return ((_yAxisValuesSum - Slope*_xAxisValuesSum)/_count);
        }

        private double CalculateStart()
        {
            return (Slope*_xAxisValues.First() + Intercept);
        }

        private double CalculateEnd()
        {
            return (Slope*_xAxisValues.Last() + Intercept);
        }
    }
}
