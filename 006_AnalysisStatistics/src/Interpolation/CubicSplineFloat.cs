using System;

namespace Analysis.Interpolation
{
    /// <summary>
    /// A CubicSpline over single-precision values: Y keeps the given floats and Interpolate
    /// returns a float.
    /// </summary>
    public class CubicSplineFloat
    {
        private readonly CubicSpline _spline;

        public CubicSplineFloat(double[] x, float[] y, bool clampedEnds = false)
        {
            Y = y;
            _spline = new CubicSpline(x, Array.ConvertAll(y, v => (double)v), clampedEnds);
        }

        public CubicSplineFloat(float[] x, float[] y, bool clampedEnds = false)
            : this(Array.ConvertAll(x, v => (double)v), y, clampedEnds)
        {
        }

        public float[] Y { get; private set; }

        public float Interpolate(double x)
        {
            return (float)_spline.Interpolate(x);
        }
    }
}
