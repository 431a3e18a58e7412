/*
 * Turns three laser readings (A, B, C) taken along a travelled distance into an elevation profile.
 * It treats the second difference 2B − A − C as an acceleration and integrates it twice over fixed
 * distance steps. AR900Conditioning and MedianLaser condition one stream each, and
 * RtpProfileGenerator integrates one step per call. RtpProfileGenerator900 averages raw samples
 * into 5 mm steps as they arrive, integrates in decimal, stores (x, y) points under a lock and
 * fits a cubic spline on demand. RtpProfileGenerator900_4a only bins each laser by distance while
 * pushing; all filtering and integration run when a profile is first requested.
 */
using System.Collections.Generic;
using System;
using System.Linq;

namespace Analysis.RTP
{
    /// <summary>
    /// Conditions one stream. A value that jumps more than alpha from its neighbour is replaced by
    /// the median of the last three values. Any other value feeds the bias average. Either way the
    /// result is published minus the current bias.
    /// </summary>
    internal class AR900Conditioning
    {
        double _alpha = double.MaxValue;
        Statistics.RunningAverage _bias;

        double[] _v = new double[3];

        Queue<double> _median = new Queue<double>();

        internal AR900Conditioning(double SamplesPerSecond, double Alpha)
        {
            _alpha = Alpha;
            // The bias window spans nine seconds of samples, e.g. 2000 samples per second gives
            // 18000.
            int samples = (int)Math.Round(SamplesPerSecond * 9);
            _bias = new Statistics.RunningAverage(samples);
        }

        public double Value { get; private set; }

        public void Push(double value)
        {
            //move values over one
            _v[2] = _v[1];
            _v[1] = _v[0];
            _v[0] = value;

            double d1 = Math.Abs(_v[0] - _v[1]);
            double d2 = Math.Abs(_v[1] - _v[2]);

            // A single spike is flagged on three pushes in a row. With alpha 2 and inputs 1, 1,
            // 10, 1, 1: pushing 10 gives d1 = 9; the next push gives d1 = d2 = 9; the one after
            // gives d2 = 9. Each of these publishes the median of its three values.
            if (d1 > _alpha || d2 > _alpha)
            {//outlier found
                // Outliers are never pushed into the bias; _bias.Pop is called instead.
                _bias.Pop();
                List<double> copy = new List<double>(_v);
                copy.Sort(); //sort the list to find median

                // After sorting three values, index 1 is the median.
                Value = copy[1] - _bias.Average;
                return;
            }

            _bias.Push(value);
            Value = value - _bias.Average;

        }
    }

    /// <summary>
    /// Subtracts the mean (not the median) of the first N values it sees. After N values the zero
    /// stays frozen.
    /// </summary>
    internal class MedianLaser
    {
        double _zero;
        int _zeroSampleCount = 1120;
        Queue<double> _median = new Queue<double>();

        internal MedianLaser(double WindowFeet, double IntegrationFeet)
        {
            // N is twice the number of integration steps in the window, e.g. 5 ft at 12 steps per
            // foot gives 5 / (1/12) * 2 = 120.
            _zeroSampleCount = (int)Math.Round(WindowFeet / IntegrationFeet * 2);
        }

        double CalculateZero()
        {
            if (_median.Count <= 0)
                return 0;
            else
                return _median.Average();
        }

        internal double ZeroValue(double value)
        {
            // The zero includes the current value, so the very first call returns 0. From call N +
            // 1 on, values are no longer queued and the zero stays fixed.
            if (_median.Count < _zeroSampleCount)
            {
                _median.Enqueue(value);
                _zero = CalculateZero();
            }
            return value - _zero;
        }
    }

    public class RtpProfileGenerator
    {
        public RtpProfileGenerator(double IntegrationsPerFoot, double SampleRate, int DigitalDiv, bool ApplyFilter)
        {
            // Converts integrations per foot into feet per step, e.g. 12 per foot gives 1/12 ft.
            // Each MedianLaser sizes its zero window from this.
            double deltaFoot = 1 / IntegrationsPerFoot;

            _a = new MedianLaser(5, deltaFoot);
            _b = new MedianLaser(5, deltaFoot);
            _c = new MedianLaser(5, deltaFoot);

            _div = DigitalDiv;

            // The band-pass filter exists only when requested with a positive rate. Filtered and
            // Sample both check for it.
            if (ApplyFilter && SampleRate > 0)
                Filter = new Filter.BandPassLegacy(SampleRate, 1, 200);
        }


        public Filter.BandPassLegacy Filter { get; private set; }

        public bool Filtered
        {
            get
            {
                return Filter != null;
            }
        }

        MedianLaser _a, _b, _c;
        double _elev, _slope;

        /// <summary>
        /// Holds the most recent six accelerations for the trimmed mean in Integrate.
        /// </summary>
        Queue<double> _accelAvg = new Queue<double>();
        double _div = 2;

        public double Integrate(double deltaFeet, double A, double B, double C)
        {
            double acceleration = 0;
            // Each laser is zeroed by its own MedianLaser before forming 2B − A − C.
            _accelAvg.Enqueue(((_b.ZeroValue(B) * 2) - _a.ZeroValue(A) - _c.ZeroValue(C)));

            // The queue is trimmed back to six only once a seventh value arrives. Then one max and
            // one min are dropped, so four values are averaged. For 1, 2, 3, 4, 5, 100: (115 − 100
            // − 1) / 4 = 3.5. Up to six values use a plain mean.
            if (_accelAvg.Count > 6)
            {
                _accelAvg.Dequeue();
                double sum = _accelAvg.Sum();
                double min = _accelAvg.Min();
                double max = _accelAvg.Max();

                acceleration = (sum - max - min) / (_accelAvg.Count - 2);
            }
            else
                acceleration = _accelAvg.Average();

            // Elevation uses the slope from before this step, so it must be updated before the
            // slope.
            _elev += _slope * deltaFeet + acceleration * deltaFeet * deltaFeet / 2;
            _slope += acceleration * deltaFeet;

            return _elev;
        }

        public double Sample()
        {
            if (Filter == null)
                return _elev;
            return Filter.Filter(_elev);
        }
    }

    public class RtpProfileGenerator900 : IRtpProfileGenerator900
    {
        /// <summary>
        /// Integration state is kept in decimal so that many tiny steps add up without binary
        /// rounding drift.
        /// </summary>
        decimal _velocityInSec;
        decimal _displacementIn;
        double _totalMillimeters;
        double _lastSample;

        Laser900 A, B, C;
        Filter.HighPassLegacy _hp;

        public double MillimetersPerIntegration { get; private set; } = 5;
        int MaxSamplesPerWindow = 2000;
        /// <summary>
        /// Defaults match a 5 mm step (about 0.016404 ft) and half its square. The constructor
        /// recomputes both from the requested step.
        /// </summary>
        decimal _delta_ft = 0.016404m;
        decimal _half_ft2 = 0.00013454560800000m;

        /// <summary>
        /// ABC_Integration receives one entry per integration step. ABC_2kHz receives one entry per
        /// pushed sample between 100 and 350 ft, holding the oldest value in each window.
        /// </summary>
        public List<Tuple<float, float, float>> ABC_Integration { get; private set; } = new List<Tuple<float, float, float>>();
        public List<Tuple<float, float, float, float>> ABC_2kHz { get; private set; } = new List<Tuple<float, float, float, float>>();

        /// <summary>
        /// Constructor for a RTP reduction set
        /// </summary>
        /// <param name="output">Desired output value from the reduction</param>
        /// <param name="aMillimetersPerIntegration">The millimeter distance between each integration output</param>
        /// <param name="aMaxSamplesPerWindow">The maximum number of laser samples kept for each integration interval</param>
        public RtpProfileGenerator900(RtpOutput output, double aMillimetersPerIntegration = 5.0, int aMaxSamplesPerWindow = 2000)
        {
            _output = output;
            MillimetersPerIntegration = aMillimetersPerIntegration;
            MaxSamplesPerWindow = aMaxSamplesPerWindow;
            // Step length in feet; the integration below uses this Δ and 0.5·Δ².
            _delta_ft = (decimal)UnitsLib.UnitConverter.Convert(MillimetersPerIntegration, UnitsLib.LengthUnits.Millimeters, UnitsLib.LengthUnits.Feet);
            _half_ft2 = _delta_ft * _delta_ft * 0.5M;

            _velocityInSec = 0;
            _displacementIn = 0;

            A = new Laser900(MaxSamplesPerWindow);
            B = new Laser900(MaxSamplesPerWindow);
            C = new Laser900(MaxSamplesPerWindow);


            _hp = new Filter.HighPassLegacy(1 / (double)_delta_ft, 333.33);
        }

        private Interpolation.CubicSpline _profile;
        private RtpOutput _output;

        /// <summary>
        /// Every call adds one sample to each laser. An integration step happens only when the
        /// distance has moved at least one step past the last one taken.
        /// </summary>
        public void Push(double Feet, double a, double b, double c, double s = 0)
        {
            // A non-finite distance drops the whole sample; the lasers are not fed.
            if (double.IsInfinity(Feet) || double.IsNaN(Feet))
                return;

            //Push values to collectors
            A.Push(a);
            B.Push(b);
            C.Push(c);

            if (Feet > 100 && Feet < 350)
            {
                // Peek gives the oldest value in a laser's window, or −1 when the window is empty.
                ABC_2kHz.Add(new Tuple<float, float, float, float>((float)A.Peek(), (float)B.Peek(), (float)C.Peek(), (float)s));
            }

            //get distance in MM
            _totalMillimeters = Feet * UnitsLib.Conversions.FEET_TO_MILLIMETERS;
            //if enough samples collected
            if (_totalMillimeters - _lastSample >= MillimetersPerIntegration)
            {
                //pop data and reset the 0 value (essentially a Median 0 filter)
                double A1 = A.Pop();
                double B1 = B.Pop();
                double C1 = C.Pop();

                //calculate acceleration
                decimal acceleration = (decimal)(B1 * 2 - A1 - C1);

                // Velocity is updated first, so displacement adds the new velocity times Δ plus
                // the 0.5·a·Δ² term.
                _velocityInSec += acceleration * _delta_ft;
                _displacementIn += _velocityInSec * _delta_ft + acceleration * _half_ft2;
                double outVal = (double)_displacementIn;
                ABC_Integration.Add(new Tuple<float, float, float>((float)A1, (float)B1, (float)C1));

                //push values into the data buffers
                lock (_xylock)
                {
                    // x is the step index times the step length, starting at 0. It does not come
                    // from the pushed distance.
                    double x = _xyIntegration.Count * (double)_delta_ft;
                    double y = 0;
                    // An output value not listed here leaves y at 0.
                    switch (_output)
                    {
                        case RtpOutput.DisplacementIn:
                            y = outVal;
                            break;
                        case RtpOutput.VelocityInSec:
                            y = (double)_velocityInSec;
                            break;
                        case RtpOutput.AccelerationInSqSec:
                            y = (double)acceleration;
                            break;
                        case RtpOutput.AIn:
                            y = A1;
                            break;
                        case RtpOutput.BIn:
                            y = B1;
                            break;
                        case RtpOutput.CIn:
                            y = C1;
                            break;

                    }
                    _xyIntegration.Add(new Tuple<double, double>(x, y));
                }

                _lastSample += MillimetersPerIntegration;
            }

        }

        /// <summary>
        /// Shared by Push and GenerateProfile; every access in those two goes through _xylock.
        /// </summary>
        List<Tuple<double, double>> _xyIntegration = new List<Tuple<double, double>>();
        object _xylock = new object();

        /// <summary>
        /// Collects one laser's valid samples between integration steps and reduces them to a
        /// robust average. The result is measured against a long running zero.
        /// </summary>
        internal class Laser900
        {
            double _value;
            double _lastValid;
            /// <summary>
            /// Counts consecutive NaN samples and resets to 0 on the next valid one.
            /// </summary>
            int _windowError = 0;

            internal int ValidSamples { get; private set; }
            internal int InvalidSamples { get; private set; }
            internal int Samples
            {
                get
                {
                    return ValidSamples + InvalidSamples;
                }
            }

            int _maxSamplesPerWindow = 2000;

            Queue<double> _window = new Queue<double>();
            Filter.LowPassLegacy _lp;
            Statistics.RunningAverage _zero = new Statistics.RunningAverage(2000 * 10);

            internal Laser900(int MaxSamplesPerWindow)
            {
                _lp = new Filter.LowPassLegacy(2000, 0.5);
                _maxSamplesPerWindow = MaxSamplesPerWindow;
            }

            /// <summary>
            /// If the window is empty, the previous value (initially 0) is kept. This gives steps
            /// with no new samples a repeated reading.
            /// </summary>
            internal double Pop()
            {
                if (_window.Count > 0)
                    _value = MAverage(_window);

                while (_window.Count > 0)
                {
                    _window.Dequeue();
                }
                return _value - _zero.Average;
            }

            internal void Push(double v)
            {
                // NaN samples only count as invalid; they never reach the window or the zero.
                if (double.IsNaN(v))
                {
                    InvalidSamples++;
                    _windowError++;
                    return;
                }

                _windowError = 0;

                _lastValid = v;
                ValidSamples++;
                _zero.Push(v);

                _window.Enqueue(v);
                // Caps the window, dropping the oldest samples first.
                while (_window.Count > _maxSamplesPerWindow)
                    _window.Dequeue();
            }

            internal double Peek()
            {
                if (_window.Count <= 0)
                    return -1;
                return _window.Peek();
            }

            /// <summary>
            /// More than five values: drop one max and one min, then average. Three to five values:
            /// drop whichever extreme lies farther from the mean; e.g. 1, 2, 9 has mean 4, and 9 −
            /// 4 &gt; 4 − 1 removes 9, giving 1.5. Fewer than three: plain mean. Pop never calls
            /// this on an empty window.
            /// </summary>
            double MAverage(Queue<double> q)
            {
                List<double> l = q.ToList();

                if (l.Count > 5)
                {
                    double max = l.Max();
                    double min = l.Min();
                    l.Remove(max);
                    l.Remove(min);
                    return l.Average();
                }

                if (l.Count >= 3)
                {
                    double avg = l.Average();
                    double max = l.Max();
                    double min = l.Min();
                    if (max - avg > avg - min)
                        l.Remove(max);
                    else
                        l.Remove(min);
                    return l.Average();
                }

                return l.Average();
            }
        }

        private void GenerateProfile()
        {
            lock (_xylock)
            {
                // Takes a snapshot under the lock so a concurrent Push cannot change the list
                // while the spline inputs are read.
                var array = _xyIntegration.ToArray();
                double[] x = array.Select(i => i.Item1).ToArray();
                double[] y = array.Select(j => j.Item2).ToArray();

                _profile = new Interpolation.CubicSpline(x, y);
            }
        }

        /// <summary>
        /// The spline is built once and reused, so points pushed later are ignored until Elevation
        /// rebuilds it. The per-laser outputs are always 0 here, and this overload has no
        /// minimum-point guard.
        /// </summary>
        public void ElevationAt(double ft, out double profile, out double a, out double b, out double c)
        {
            if (_profile == null)
                GenerateProfile();

            profile = _profile.Interpolate(ft);
            a = 0;
            b = 0;
            c = 0;
        }

        public double ElevationAt(double ft)
        {
            // Fewer than three points returns 0 instead of fitting a spline.
            if (_xyIntegration.Count < 3)
                return 0;

            if (_profile == null)
                GenerateProfile();
            return _profile.Interpolate(ft);
        }

        /// <summary>
        /// Always rebuilds the spline, then samples it every ftPerSample from 0. The count is
        /// truncated: 10.3 ft at 0.25 ft gives 41 samples, from 0 to 10.0 ft.
        /// </summary>
        public double[] Elevation(double ftPerSample)
        {
            if (_xyIntegration.Count < 3)
                return new double[0];

            GenerateProfile();

            // _totalMillimeters holds the distance of the last pushed sample.
            double totalFeet = UnitsLib.UnitConverter.Convert(_totalMillimeters, UnitsLib.LengthUnits.Millimeters, UnitsLib.LengthUnits.Feet);
            int nSamples = (int)(totalFeet / ftPerSample);
            double[] retval = new double[nSamples];

            for (int i = 0; i < nSamples; i++)
            {
                retval[i] = _profile.Interpolate(i * ftPerSample);
            }

            return retval;
        }
    }

    /// <summary>
    /// Bins each laser's samples by distance while pushing. It defers filtering, zeroing, tilt
    /// scaling and double integration to the first profile request.
    /// </summary>
    public class RtpProfileGenerator900_4a : IRtpProfileGenerator900
    {
        double _totalMillimeters;
        Interpolation.CubicSpline _profile;
        Interpolation.CubicSpline _a, _b, _c;
        RtpOutput _output;

        public Laser900 A { get; private set; }
        public Laser900 B { get; private set; }
        public Laser900 C { get; private set; }
        public double MinMillimetersPerIntegration = 5;
        public double MaxMillimetersPerIntegration = 25;
        public List<Tuple<float, float, float>> ABC_Integration { get; private set; } = new List<Tuple<float, float, float>>();

        public List<Tuple<ushort, ushort, ushort>> ABC_2kHz { get; private set; } = new List<Tuple<ushort, ushort, ushort>>();

        List<Tuple<double, double>> _xyIntegration = new List<Tuple<double, double>>();
        object _xylock = new object();


        public RtpProfileGenerator900_4a(RtpOutput output)
        {
            _output = output;

            // Each laser closes a bin every 2.5 mm of travel.
            double binWidthFt = UnitsLib.UnitConverter.Convert(2.5, UnitsLib.LengthUnits.Millimeters, UnitsLib.LengthUnits.Feet);

            A = new Laser900(binWidthFt);
            B = new Laser900(binWidthFt);
            C = new Laser900(binWidthFt);

            // The seed point counts toward _xyIntegration.Count, so Elevation needs at least two
            // pushes to pass its check of three.
            _xyIntegration.Add(new Tuple<double, double>(0, 0));
        }


        /// <summary>
        /// Appends a 2kHz sample (ft) to the laser bins. Call order should be first sample, second, etc. 
        /// </summary>
        public void Push(double Feet, double a, double b, double c, double s = 0)
        {
            if (double.IsInfinity(Feet) || double.IsNaN(Feet))
                return;

            A.Push(Feet, a, s);
            B.Push(Feet, b, s);
            C.Push(Feet, c, s);
            lock (_xylock)
            {
                // Pairs the raw B reading with its distance. In this class only the list's count
                // is read later.
                _xyIntegration.Add(new Tuple<double, double>(Feet, b));
            }
            // Keeps the farthest distance seen, so a backward step does not shorten the output of
            // Elevation.
            _totalMillimeters = Math.Max(_totalMillimeters, Feet * UnitsLib.Conversions.FEET_TO_MILLIMETERS);
        }

        /// <summary>
        /// Resamples each laser's filtered spline every 5 mm from 0 to the farthest closed bin. It
        /// removes each laser's spline mean, scales by tilt, tapers the ends of long runs and
        /// integrates 2B − A − C. Then it fits splines to the result and to each laser.
        /// </summary>
        private void GenerateProfile()
        {
            Interpolation.CubicSpline a = A.Spline;
            Interpolation.CubicSpline b = B.Spline;
            Interpolation.CubicSpline c = C.Spline;

            double integrationDistMm = 5;
            decimal deltaFt = (decimal)(integrationDistMm * UnitsLib.Conversions.MILLIMETERS_TO_FEET);
            decimal half_ft2 = deltaFt * deltaFt * 0.5M;

            decimal velocityInSec = 0;
            decimal displacementIn = 0;
            double findMaxFeet = Math.Max(C.MaxFeet, Math.Max(A.MaxFeet, B.MaxFeet));

            // Truncated step count, e.g. a last bin at 100 ft gives 30480 mm / 5 = 6096 steps.
            int numIntegrations = (int)(findMaxFeet * UnitsLib.Conversions.FEET_TO_MILLIMETERS / integrationDistMm);

            double[] x = new double[numIntegrations];
            double[] y = new double[numIntegrations];
            double[] a1 = new double[numIntegrations];
            double[] b1 = new double[numIntegrations];
            double[] c1 = new double[numIntegrations];

            double mean0a = a.Y.Average();
            double mean0b = b.Y.Average();
            double mean0c = c.Y.Average();

            // Tilt comes from the difference of the A and C raw means over 24. A difference of 2.4
            // gives angle 0.1, atan ≈ 0.0997 and scale ≈ 0.81.
            double angle = Math.Abs((A.Zero - C.Zero) / 24);
            var scale = Math.Pow(1 - Math.Atan(angle), 2);

            double gain_max = 50;


            for (int i = 0; i < numIntegrations; i++)
            {

                double ft = (double)((decimal)i * deltaFt);
                double gain = 1;
                // Tapering applies only to runs longer than 628 ft, over the first 50 ft and the
                // last 50 ft. The end region reuses the same curve, measured from 50 ft before the
                // end.
                if (findMaxFeet > gain_max * 2 + 528)
                {
                    if (ft < gain_max)
                        gain = WarmGain(ft);
                    else if (ft >= findMaxFeet - gain_max)
                        gain = WarmGain(ft - (findMaxFeet - gain_max));
                }

                double ya = (a.Interpolate(ft) - mean0a) * scale;
                double yb = (b.Interpolate(ft) - mean0b) * scale;
                double yc = (c.Interpolate(ft) - mean0c) * scale;
                decimal acceleration = (decimal)((yb + yb - ya - yc) * (gain));

                // The gain is applied both inside the cast and here, so the acceleration scales by
                // gain squared.
                acceleration *= (decimal)gain;

                velocityInSec += acceleration * deltaFt;
                displacementIn += velocityInSec * deltaFt + acceleration * half_ft2;


                switch (_output)
                {
                    case RtpOutput.DisplacementIn:
                        y[i] = (double)displacementIn;
                        break;
                    case RtpOutput.VelocityInSec:
                        y[i] = (double)velocityInSec;
                        break;
                    case RtpOutput.AccelerationInSqSec:
                        y[i] = (double)acceleration;
                        break;
                    case RtpOutput.AIn:
                        y[i] = ya;
                        break;
                    case RtpOutput.BIn:
                        y[i] = yb;
                        break;
                    case RtpOutput.CIn:
                        y[i] = yc;
                        break;
                }
                x[i] = ft;
                a1[i] = ya;
                b1[i] = yb;
                c1[i] = yc;

            }

            // All four splines share the same x grid of 5 mm steps.
            _profile = new Interpolation.CubicSpline(x, y);
            _a = new Interpolation.CubicSpline(x, a1);
            _b = new Interpolation.CubicSpline(x, b1);
            _c = new Interpolation.CubicSpline(x, c1);
        }

        /// <summary>
        /// Blends a logistic curve from about 1 down to vx / 1000. At 0 it gives ≈ 0.998, at 2.5 it
        /// gives (1 + 0.0025) / 2 ≈ 0.50, and at 10 ft it gives ≈ 0.01.
        /// </summary>
        double WarmGain(double vx)
        {
            double k = 2.5;
            double vmax = 1000;
            double vb = 2.5;
            double min_b = 1;
            double a = Math.Exp(k * (vx - vb));
            return (min_b + (vx / vmax) * a) / (1 + a);
        }

        /// <summary>
        /// Builds once; the per-laser outputs are the scaled, zero-mean values used to form the
        /// acceleration.
        /// </summary>
        public void ElevationAt(double ft, out double profile, out double a, out double b, out double c)
        {
            if (_profile == null)
                GenerateProfile();

            profile = _profile.Interpolate(ft);
            a = _a.Interpolate(ft);
            b = _b.Interpolate(ft);
            c = _c.Interpolate(ft);
        }

        /// <summary>
        /// Unlike Elevation, this has no minimum-point guard and never rebuilds a spline already
        /// built.
        /// </summary>
        public double ElevationAt(double ft)
        {
            if (_profile == null)
                GenerateProfile();

            return _profile.Interpolate(ft);
        }

        public double[] Elevation(double ftPerSample)
        {
            if (_xyIntegration.Count < 3)
                return new double[0];

            // Rebuilds on every call, so samples pushed since the last build are included.
            GenerateProfile();

            double totalFeet = UnitsLib.UnitConverter.Convert(_totalMillimeters, UnitsLib.LengthUnits.Millimeters, UnitsLib.LengthUnits.Feet);
            int nSamples = (int)(totalFeet / ftPerSample);
            double[] retval = new double[nSamples];

            for (int i = 0; i < nSamples; i++)
            {
                retval[i] = _profile.Interpolate(i * ftPerSample);
            }

            return retval;
        }


        /// <summary>
        /// Groups one laser's valid samples into distance bins. Each closed bin's robust average is
        /// stored against the distance at which it closed.
        /// </summary>
        public class Laser900
        {
            /// <summary>
            /// Starts at 0, so the first bin closes at the first sample at least one bin width from
            /// 0.
            /// </summary>
            double _xEdge;
            internal double MaxFeet { get; private set; }
            public Tuple<double, double>[] XY
            {
                get
                {
                    // Keys and Values of one Dictionary enumerate in matching order, so index r
                    // pairs each distance with its value.
                    var x = _xys.Keys.ToArray();
                    var y = _xys.Values.ToArray();

                    var result = new Tuple<double, double>[_xys.Count];
                    for (int r = 0; r < result.Length; r++)
                    {
                        result[r] = new Tuple<double, double>(x[r], y[r]);
                    }

                    return result;
                }
            }
            Dictionary<double, double> _xys = new Dictionary<double, double>();

            double _binWidthFt = 0.082021;
            List<double> _yRaw = new List<double>();
            List<double> _yBuffer = new List<double>();
            /// <summary>
            /// Mean of every valid raw sample since construction; A.Zero and C.Zero feed the tilt
            /// estimate.
            /// </summary>
            public double Zero { get { return _yRaw.Average(); } }

            public Interpolation.CubicSpline Spline
            {
                get
                {
                    double[] x = _xys.Keys.ToArray();
                    double[] y = _xys.Values.ToArray();

                    // Recomputed on every get: the bin values pass through a Butterworth high pass
                    // at 1/50, then a low pass at 1. The bin width is used as spacing for both.
                    Profile.Butterworth.ThirdOrderHighPass(_binWidthFt, 1 / 50d, ref y);
                    Profile.Butterworth.ThirdOrderLowPass(_binWidthFt, 1, ref y);

                    return new Interpolation.CubicSpline(x, y);
                }
            }

            internal Laser900(double binWidthFt = 0.082021)
            {
                _binWidthFt = binWidthFt;
            }

            double AbsMin(double a, double b)
            {
                if (Math.Abs(a) < Math.Abs(b))
                    return a;
                return b;
            }

            internal void Push(double x, double y, double s)
            {
                if (double.IsNaN(y))
                    return;

                _yRaw.Add(y);
                _yBuffer.Add(y);

                // The sample that crosses the edge is included in the closing bin. With a 0.0082
                // ft width and the edge at 0, samples at 0.004 and 0.009 ft close one bin keyed
                // 0.009 holding both values.
                if (x - _xEdge >= _binWidthFt)
                {
                    double v = MAverage(_yBuffer);
                    if (!double.IsNaN(v))
                    {
                        // If a distance closes a bin twice, the value with the smaller magnitude
                        // is kept.
                        if (_xys.ContainsKey(x))
                        {
                            _xys[x] = AbsMin(_xys[x], v);
                        }
                        else
                        {
                            _xys.Add(x, v);

                        }
                    }
                    MaxFeet = x;
                    _xEdge = x;
                    _yBuffer.Clear();
                }
            }

            /// <summary>
            /// One value returns itself and two return their mean. Three return the median and four
            /// the mean of the middle two. Five or more drop a third from each end, so 7 values
            /// average the middle 3. An empty list yields NaN, which Push skips.
            /// </summary>
            double MAverage(List<double> l)
            {
                if (l.Count == 1)
                    return l[0];

                if (l.Count == 2)
                    return l.Average();

                var copy = new List<double>(l);
                copy.Sort();

                if (l.Count == 3)
                    return copy[1];

                if (l.Count == 4)
                    return copy.Skip(1).Take(2).Average();

                if (l.Count >= 5)
                {
                    int trim = copy.Count / 3;
                    return copy.Skip(trim).Take(copy.Count - 2 * trim).Average();
                }

                return double.NaN;
            }
        }

    }
}
