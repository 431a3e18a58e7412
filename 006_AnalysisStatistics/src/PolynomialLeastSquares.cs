using System;
using System.Collections.Generic;

namespace Analysis.Statistics
{
    /// <summary>
    /// Least-squares fit of a polynomial of a given degree through (x, y) points.
    /// </summary>
    public static class PolynomialLeastSquares
    {
        /// <summary>
        /// Returns degree + 1 coefficients in ascending power order (constant, linear, square...).
        /// The normal equations are solved by Gaussian elimination with partial pivoting.
        /// </summary>
        public static List<double> FindPolynomialLeastSquaresFit(float[] x, float[] y, int degree)
        {
            int n = degree + 1;
            // augmented matrix of the normal equations: sum(x^(i+j)) * c = sum(y * x^i)
            double[,] m = new double[n, n + 1];
            for (int k = 0; k < x.Length; k++)
            {
                for (int i = 0; i < n; i++)
                {
                    for (int j = 0; j < n; j++)
                        m[i, j] += Math.Pow(x[k], i + j);
                    m[i, n] += y[k] * Math.Pow(x[k], i);
                }
            }

            for (int col = 0; col < n; col++)
            {
                int pivot = col;
                for (int r = col + 1; r < n; r++)
                    if (Math.Abs(m[r, col]) > Math.Abs(m[pivot, col])) pivot = r;
                for (int c = 0; c <= n; c++)
                {
                    double t = m[col, c]; m[col, c] = m[pivot, c]; m[pivot, c] = t;
                }
                for (int r = 0; r < n; r++)
                {
                    if (r == col) continue;
                    double f = m[r, col] / m[col, col];
                    for (int c = col; c <= n; c++)
                        m[r, c] -= f * m[col, c];
                }
            }

            List<double> coefficients = new List<double>(n);
            for (int i = 0; i < n; i++) coefficients.Add(m[i, n] / m[i, i]);
            return coefficients;
        }
    }
}
