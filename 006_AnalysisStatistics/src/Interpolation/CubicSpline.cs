using System;

namespace Analysis.Interpolation
{
    /// <summary>
    /// Cubic spline through points whose x values rise strictly; the caller keeps that order.
    /// With clampedEnds the curve leaves both end points flat (zero slope); otherwise the ends
    /// are natural (zero curvature). Beyond the first or last x the end piece is extended.
    /// </summary>
    public class CubicSpline
    {
        private readonly double[] _m;

        public CubicSpline(double[] x, double[] y, bool clampedEnds = false)
        {
            X = x;
            Y = y;
            int n = x.Length;
            _m = new double[n];
            if (n < 3 && !clampedEnds) return;
            if (n < 2) return;

            // tridiagonal system for the second derivatives: a (below), b (diagonal), c (above)
            double[] a = new double[n], b = new double[n], c = new double[n], d = new double[n];
            for (int i = 1; i < n - 1; i++)
            {
                double h0 = x[i] - x[i - 1], h1 = x[i + 1] - x[i];
                a[i] = h0;
                b[i] = 2 * (h0 + h1);
                c[i] = h1;
                d[i] = 6 * ((y[i + 1] - y[i]) / h1 - (y[i] - y[i - 1]) / h0);
            }
            if (clampedEnds)
            {
                double hf = x[1] - x[0], hl = x[n - 1] - x[n - 2];
                b[0] = 2 * hf; c[0] = hf; d[0] = 6 * (y[1] - y[0]) / hf;
                a[n - 1] = hl; b[n - 1] = 2 * hl; d[n - 1] = -6 * (y[n - 1] - y[n - 2]) / hl;
            }
            else
            {
                b[0] = 1;
                b[n - 1] = 1;
            }

            // Thomas algorithm
            for (int i = 1; i < n; i++)
            {
                double f = a[i] / b[i - 1];
                b[i] -= f * c[i - 1];
                d[i] -= f * d[i - 1];
            }
            _m[n - 1] = d[n - 1] / b[n - 1];
            for (int i = n - 2; i >= 0; i--)
                _m[i] = (d[i] - c[i] * _m[i + 1]) / b[i];
        }

        public double[] X { get; private set; }

        public double[] Y { get; private set; }

        public double MinX
        {
            get { return X[0]; }
        }

        public double MaxX
        {
            get { return X[X.Length - 1]; }
        }

        public double Interpolate(double x)
        {
            if (X.Length == 1) return Y[0];

            int i = Array.BinarySearch(X, x);
            if (i < 0) i = ~i - 1;
            i = Math.Max(0, Math.Min(X.Length - 2, i));

            double h = X[i + 1] - X[i];
            double left = X[i + 1] - x, right = x - X[i];
            return _m[i] * left * left * left / (6 * h) + _m[i + 1] * right * right * right / (6 * h)
                + (Y[i] / h - _m[i] * h / 6) * left + (Y[i + 1] / h - _m[i + 1] * h / 6) * right;
        }
    }
}
