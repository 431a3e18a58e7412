/*
 * Records distance in feet against time and answers speed, distance and time queries from it. A
 * cubic spline over the pushed points is built on the first Velocity or DistanceFeet call and
 * dropped by every Push, so points can keep arriving between queries. TimeSeconds searches the raw
 * points instead.
 */
using System;
using System.Collections.Generic;

using Analysis.Interpolation;
using UnitsLib;

namespace Analysis.Profile
{
    public class TimeDistance : IDisposable
    {
        private List<double> _time = new List<double>();
        private List<double> _distance = new List<double>();
        private CubicSpline _csDistance;

        public void Push(double t, double d)
        {
            _time.Add(t);
            _distance.Add(d);
            _csDistance = null;
        }

        /// <summary>
        /// Averages speed in m/s over one second on each side, clipped to the recorded range. For
        /// example, at 10 s, points at 9 s and 11 s lying 30 ft apart give 30 × 0.3048 / 2 ≈ 4.57
        /// m/s. Zero or falling distance returns 0.
        /// </summary>
        public double Velocity(double seconds)
        {
            if (_csDistance == null)
            {
                _csDistance = new CubicSpline(_time.ToArray(), _distance.ToArray(), false);
            }
            double t0 = Math.Max(_csDistance.MinX, seconds - 1.0d);
            double t1 = Math.Min(_csDistance.MaxX, seconds + 1.0d);
            double d0 = _csDistance.Interpolate(t0);
            double d1 = (_csDistance.Interpolate(t1) - d0) * UnitsLib.Conversions.FEET_TO_METERS;
            double Δt = t1 - t0;

            if (Δt > 0.0d && d1 > 0.0d)
            {
                return d1 / Δt;
            }
            return 0;
        }

        public double DistanceFeet(double seconds)
        {
            if (_csDistance == null)
            {
                _csDistance = new CubicSpline(_time.ToArray(), _distance.ToArray(), false);
            }
            return _csDistance.Interpolate(seconds);
        }

        /// <summary>
        /// Finds the first pair of points that brackets feet and interpolates time linearly, which
        /// relies on distance rising with time; if no point exceeds feet, the bracket stays all
        /// zeros.
        /// </summary>
        public double TimeSeconds(double feet)
        {
            double t0, d0, t1, d1;
            t0 = d0 = t1 = d1 = 0;
            for (int i = 1; i < _distance.Count; ++i)
            {
                if (_distance[i] == feet)
                {
                    return _time[i];
                }
                else if (_distance[i] > feet)
                {
                    t0 = _time[i - 1];
                    d0 = _distance[i - 1];
                    t1 = _time[i];
                    d1 = _distance[i];
                    break;
                }
            }
            return Linear.InterpolateBetween(d0, t0, d1, t1, feet);
        }

        public void Dispose()
        {
            _time = null;
            _distance = null;
        }
    }
}
