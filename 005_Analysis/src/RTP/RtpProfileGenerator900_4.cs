/*
 * Collects readings from three lasers A, B and C keyed by distance in feet, then builds an
 * elevation profile over the whole dataset at once. GenerateProfile resamples each laser's spline
 * every 2 mm after removing its mean and forms 2·B − A − C as an acceleration-like value. It
 * double-integrates that value over distance and keeps the chosen output and the three laser
 * traces as splines. ElevationAt builds the profile on first use and then reuses it, while
 * Elevation rebuilds it each time. Push also records B against distance in a locked list for
 * display.
 */
using Analysis.Interpolation;
using System;
using System.Collections.Generic;
using System.Linq;
using UnitsLib;
using static UnitsLib.Conversions;

namespace Analysis.RTP
{
    /// <summary>
    /// This is the old method for RTP where the calculations and development were done inside the RTP method.<para></para>
    /// 
    /// It uses the whole dataset and does not process section by section.<para></para>
    /// </summary>
    public class RtpProfileGenerator900_4 : IRtpProfileGenerator900
    {
        /// <summary>
        /// This is the furthest distance pushed so far, in millimeters; it sets the length of the
        /// array Elevation returns.
        /// </summary>
        private double _totalMillimeters;
        private CubicSpline _profile;
        private CubicSpline _a;
        private CubicSpline _b;
        private CubicSpline _c;
        private RtpOutput _output;

        public List<Tuple<float, float, float>> ABC_Integration { get; private set; } = new List<Tuple<float, float, float>>();

        public List<Tuple<ushort, ushort, ushort>> ABC_2kHz { get; private set; } = new List<Tuple<ushort, ushort, ushort>>();

        public Laser900 A { get; private set; }

        public Laser900 B { get; private set; }

        public Laser900 C { get; private set; }

        public double MinMillimetersPerIntegration = 5;

        public double MaxMillimetersPerIntegration = 25;

        /// <summary>
        /// For Display Purposes
        /// </summary>
        private List<Tuple<double, double>> _xyIntegration = new List<Tuple<double, double>>();

        private Object _xylock = new object();

        public RtpProfileGenerator900_4(RtpOutput output)
        {
            _output = output;
            A = new Laser900();
            B = new Laser900();
            C = new Laser900();
            _xyIntegration.Add(new Tuple<double, double>(0, 0));
        }

        public void Push(double Feet, double a, double b, double c, double s = 0)
        {
            // Non-finite distances are dropped for all three lasers together; NaN readings are
            // dropped per laser inside Laser900.Push.
            if (double.IsInfinity(Feet) || double.IsNaN(Feet)) return;
            A.Push(Feet, a);
            B.Push(Feet, b);
            C.Push(Feet, c);
            lock (_xylock)
            {
                _xyIntegration.Add(new Tuple<double, double>(Feet, b));
            }
            // This is kept as a maximum, so pushing a shorter distance later does not shrink the
            // output length.
            _totalMillimeters = Math.Max(_totalMillimeters, Feet * FEET_TO_MILLIMETERS);
        }

        private void GenerateProfile()
        {
            var a = A.Spline;
            var b = B.Spline;
            var c = C.Spline;

            double mmPerSample = 2;
            var ftPerSample = mmPerSample * MILLIMETERS_TO_FEET;
            // The fixed distance step stands in for the time step of the integration. The
            // accumulators are decimal, so the running sums carry more digits than double and are
            // converted back only when stored.
            decimal fps = (decimal)ftPerSample;
            decimal ft_s2 = fps * fps * 0.5m;
            decimal velocity = 0;
            decimal displacement = 0;

            // This is the number of 2 mm steps up to the largest MaxFeet of the three lasers,
            // truncated: 100 ft gives 100 × 304.8 / 2 = 15240 samples.
            var size = (int)(Math.Max(C.MaxFeet, Math.Max(A.MaxFeet, B.MaxFeet)) * FEET_TO_MILLIMETERS / mmPerSample);

            var dftProfile = new double[size];
            var dist = new double[size];
            var dftA = new double[size];
            var dftB = new double[size];
            var dftC = new double[size];

            // This is the offset for the reference laser
            var aOffset = A.Spline.Y.Average();
            // Each access to Spline builds a new CubicSpline from the stored points, so these
            // lines build three splines beyond the ones above.
            var bOffset = B.Spline.Y.Average();
            var cOffset = C.Spline.Y.Average();

            for (int i = 0; i < size; ++i)
            {
                double ft = (double)(i * fps);

                var ya = a.Interpolate(ft) - aOffset;
                var yb = b.Interpolate(ft) - bOffset;
                var yc = c.Interpolate(ft) - cOffset;

                // The value is zero whenever B equals the mean of A and C. For example, A = 0.1, B
                // = 0.3 and C = 0.2 give 0.6 − 0.3 = 0.3.
                decimal acceleration = (decimal)(yb + yb - ya - yc);

                // Velocity is updated first; displacement then uses the new velocity plus half the
                // acceleration times the squared step.
                velocity += acceleration * fps;
                displacement += velocity * fps + acceleration * ft_s2;

                // An _output value not listed here leaves this entry at 0.
                switch (_output)
                {
                    case RtpOutput.DisplacementIn:
                        dftProfile[i] = (double)(displacement);
                        break;

                    case RtpOutput.VelocityInSec:
                        dftProfile[i] = (double)(velocity);
                        break;

                    case RtpOutput.AccelerationInSqSec:
                        dftProfile[i] = (double)(acceleration);
                        break;

                    case RtpOutput.AIn:
                        dftProfile[i] = ya;
                        break;

                    case RtpOutput.BIn:
                        dftProfile[i] = yb;
                        break;

                    case RtpOutput.CIn:
                        dftProfile[i] = yc;
                        break;
                }

                dist[i] = ft;

                dftA[i] = ya;
                dftB[i] = yb;
                dftC[i] = yc;
            }

            // dist starts at 0 and rises by one step per entry, so every spline gets increasing x.
            _profile = new CubicSpline(dist, dftProfile);
            _a = new CubicSpline(dist, dftA);
            _b = new CubicSpline(dist, dftB);
            _c = new CubicSpline(dist, dftC);
        }

        /// <summary>
        ///
        /// <paramref name="ft"/> distance in feet
        /// </summary>
        /// <param name="a">Paver Referenced Profilograph - A Reference Laser</param>
        /// <param name="b">Paver Referenced Profilograph - B Reference Laser</param>
        /// <param name="c">Paver Referenced Profilograph - C Reference Laser</param>
        public void ElevationAt(double ft, out double profile, out double a, out double b, out double c)
        {
            // The profile is built only on the first call, so points pushed afterwards are not
            // reflected here until Elevation rebuilds _profile.
            if (_profile == null)
            {
                GenerateProfile();
            }

            profile = _profile.Interpolate(ft);
            a = _a.Interpolate(ft);
            b = _b.Interpolate(ft);
            c = _c.Interpolate(ft);
        }

        public double ElevationAt(double ft)
        {
            if (_profile == null)
            {
                GenerateProfile();
            }
            return _profile.Interpolate(ft);
        }

        /// <summary>
        /// Returns the inch Elevation at sampled at <paramref name="ftPerSample"/>.
        /// </summary>
        /// <param name="ftPerSample">Sample rate. e.x. 0.1f = every 1.2f inches</param>
        public double[] Elevation(double ftPerSample)
        {
            // The list holds the seeded (0, 0) plus one point per accepted push, so fewer than two
            // pushes return an empty array.
            if (_xyIntegration.Count < 3) return new double[0];
            // This always rebuilds. The length comes from _totalMillimeters, the furthest pushed
            // distance.
            GenerateProfile();

            // The length is the furthest distance divided by the step, truncated: 30480 mm is 100
            // ft, and a step of 0.1 gives 1000 samples at 0, 0.1, … 99.9 ft.
            var size = (int)(_totalMillimeters.Convert(LengthUnits.Millimeters, LengthUnits.Feet) / ftPerSample);
            double[] e = new double[size];
            for (int i = 0; i < size; ++i)
            {
                e[i] = _profile.Interpolate(i * ftPerSample);
            }
            return e;
        }

        public class Laser900
        {
            /// <summary>
            /// This holds the x of the most recent push, not necessarily the largest x, and
            /// GenerateProfile sizes its grid from it.
            /// </summary>
            internal double MaxFeet { get; private set; }

            public Tuple<double, double>[] XY
            {
                get
                {
                    _xy.OrderBy(d => d.Key);
                    // Dictionary Keys and Values enumerate in matching order, so x[i] pairs with
                    // y[i]; the pairs come out in dictionary order.
                    var x = _xy.Keys.ToArray();
                    var y = _xy.Values.ToArray();
                    var tuple = new Tuple<double, double>[_xy.Count];
                    for (int i = 0; i < tuple.Length; i++)
                    {
                        tuple[i] = new Tuple<double, double>(x[i], y[i]);
                    }
                    return tuple;
                }
            }

            public CubicSpline Spline
            {
                get
                {
                    // A new spline is built on every access from the points in dictionary order.
                    var x = _xy.Keys.ToArray();
                    var y = _xy.Values.ToArray();
                    var Y_Average = y.Average();
                    return new CubicSpline(x, y);
                }
            }

            /// <summary>
            /// Keeps the y value with the minimum |y| for each x.
            /// </summary>
            private Dictionary<double, double> _xy = new Dictionary<double, double>();

            private double _binWidthFt = 0.1;
            private int _holdCount = 50;

            private Queue<double> _pushHold = new Queue<double>();

            internal Laser900() { }

            private double AbsMin(double a, double b)
            {
                return Math.Abs(a) < Math.Abs(b) ? a : b;
            }

            internal void Push(double x, double y)
            {
                // NaN readings are dropped without updating MaxFeet.
                if (double.IsNaN(y)) return;

                // using AbsMin will lean towards 0
                if (_xy.ContainsKey(x))
                {
                    // A repeated x keeps the reading closer to zero: a stored 0.3 and a new −0.2
                    // leave −0.2, while a stored −0.1 and a new 0.4 leave −0.1.
                    _xy[x] = AbsMin(_xy[x], y);
                }
                else
                {
                    _xy.Add(x, y);
                }

                MaxFeet = x;
            }

            /// <summary>
            /// This is a modified average <para></para>
            /// --   0   items -> NaN
            /// --   1   item  -> l[0]
            /// --   2   items -> Average
            /// --   3   items -> Median
            /// --   4   items -> Average of the two middle values
            /// --  >=5  items -> Trimmed average (drop the lowest and highest third)
            /// </summary>
            private double MAverage(List<double> l)
            {
                if (l.Count == 1)
                {
                    return l[0];
                }
                else if (l.Count == 2)
                {
                    return l.Average();
                }

                // The sort works on a copy, so the caller's list order is untouched.
                var l2 = new List<double>(l);
                l2.Sort();

                if (l.Count == 3)
                {
                    return l2[1];
                }
                else if (l.Count == 4)
                {
                    return (l2[1] + l2[2]) / 2;
                }
                else if (l.Count >= 5)
                {
                    // This trims Count / 3 from each end, rounded down: 6 items keep sorted
                    // indices 2 and 3, and 5 items keep indices 1 through 3.
                    int a = l2.Count / 3;
                    int b = (l2.Count - a);
                    int n = 0;
                    double avg = 0;
                    for (int i = a; i < b; ++i)
                    {
                        avg += l2[i];
                        ++n;
                    }
                    return avg / (b - a);
                }
                return double.NaN;
            }
        }
    }
}
