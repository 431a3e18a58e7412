/*
 * Implements first- and second-order Butterworth sections, high-pass or low-pass, as difference
 * equations whose coefficients come from a prewarped cutoff and the bilinear transform. Filter
 * carries input and output history from call to call, so one instance must see one continuous
 * signal in order. The first two samples take start-up paths before the general equation applies.
 * The static helpers run a fresh section over a whole array, forward or backward, and the
 * third-order helpers chain both sections in both directions.
 */
using System;

namespace Analysis.Profile
{
    internal class Butterworth
    {
        // Class member variables
        internal Pass Type { get; private set; }

        internal Stage Order { get; private set; }

        private double _f; // Filter cutoff frequency hertz

        private double _fc; // Filter prewarped cutoff frequency hertz

        private double _c; // Bilinear scale factor tangent interpolation

        private double _dt; // Sample period

        // Filter coefficients
        private double _d0, _d1, _d2;

        private double _n0, _n1, _n2;

        // Class member variables
        private readonly double _hpF3dB = Math.Pow(Math.Sqrt(2) - 1, 1.0 / 6);

        /// <summary>
        /// _hpF3dB is (√2 − 1)^(1/6) ≈ 0.863 and this reciprocal is ≈ 1.159. They scale the
        /// requested cutoff down for high-pass and up for low-pass before prewarping.
        /// </summary>
        private readonly double _lpF3dB = Math.Pow(Math.Sqrt(2) - 1, -1.0 / 6);

        // Filter history
        private double _x1, _x2;

        private double _y1, _y2;

        /// <summary>
        /// These mark that the first and second samples have passed; nothing resets them, so
        /// retuning does not restart the start-up paths.
        /// </summary>
        private bool _initialized_0, _initialized_1;

        internal Butterworth(Pass p, Stage s, double deltaSeconds = 0.000333333, double cutOffFrequencyHz = 0.0433)
        {
            Type = p;
            Order = s;
            _dt = deltaSeconds;
            SetCoefficients(cutOffFrequencyHz); // set all coefficients from cutoff frequency
        }

        internal void SetCoefficients(double cutOffFrequencyHz)
        {
            // This is an exact comparison with the stored cutoff, which starts at 0. A requested
            // cutoff of 0 therefore computes nothing and every coefficient stays 0. Repeating the
            // same cutoff during per-sample retuning costs nothing.
            if (cutOffFrequencyHz != _f)  // only if the frequency has changed
            {
                _f = cutOffFrequencyHz; // filter cutoff in hertz

                switch (Type)
                {
                    case Pass.High:
                        _fc = _hpF3dB * _f; // correction for 3dB attenuation at cutoff frequency
                        // With dt 0.000333333 and cutoff 0.0433, fc ≈ 0.0374 and c ≈ 3.9e-5. That
                        // makes the first-order high-pass d0 ≈ 1 and d1 ≈ −1, close to a pure
                        // difference.
                        _c = Math.Tan(Math.PI * _fc * _dt); // apply bilinear transformation

                        switch (Order)
                        {
                            case Stage.First:
                                _d0 = _c + 1;
                                _d1 = _c - 1;
                                _n0 = 1;
                                _n1 = -1;
                                // Zeroing the second-order terms lets Filter use one equation for
                                // both stages.
                                _d2 = _n2 = 0;
                                break;

                            case Stage.Second:
                                {
                                    double cSquare = _c * _c;
                                    _d0 = cSquare + _c + 1;
                                    _d1 = 2 * (cSquare - 1);
                                    _d2 = cSquare - _c + 1;
                                    _n0 = 1;
                                    _n1 = -2;
                                    _n2 = 1;
                                }
                                break;
                        }
                        break;

                    case Pass.Low:
                        _fc = _lpF3dB * _f;  // correction for 3dB attenuation at cutoff frequency
                        _c = Math.Tan(Math.PI * _fc * _dt); // apply bilinear transformation

                        switch (Order)
                        {
                            case Stage.First:
                                _d0 = _c + 1;
                                _d1 = _c - 1;
                                _n0 = _c;
                                _n1 = _c;
                                _d2 = _n2 = 0;
                                break;

                            case Stage.Second:
                                {
                                    double cSquare = _c * _c;
                                    _d0 = cSquare + _c + 1;
                                    _d1 = 2 * (cSquare - 1);
                                    _d2 = cSquare - _c + 1;
                                    _n0 = cSquare;
                                    _n1 = 2 * cSquare;
                                    _n2 = cSquare;
                                }
                                break;
                        }
                        break;
                }
            }
        } // SetCoefficients

        // Computes the output and updates the filter history (_x1, _x2, _y1, _y2)
        internal double Filter(double x)
        {
            // compute output
            double y;
            if (!_initialized_0)
            {
                y = Initialization0(x);
            }
            else if (!_initialized_1)
            {
                y = Initialization1(x);
            }
            else
            {
                // Coefficients are not normalized when computed, so the division by d0 happens
                // here on every sample. The history shift below must follow this step, because the
                // equation reads the previous values.
                y = 1 / _d0 * (_n0 * x + _n1 * _x1 + _n2 * _x2 - (_d1 * _y1 + _d2 * _y2));
            }

            // update filter history
            _x2 = _x1;
            _x1 = x;
            _y2 = _y1;
            _y1 = y;

            return y;
        } // Filter

        private double Initialization0(double x)
        {
            // No earlier history exists here. With the c above, the first-order high-pass factor
            // −d1/d0 = (1 − c)/(1 + c) ≈ 0.99992, so the first output is nearly the input.
            _initialized_0 = true;
            switch (Type)
            {
                case Pass.Low:
                    return x;

                case Pass.High:
                    switch (Order)
                    {
                        case Stage.First:
                            return -((_d1 / _d0) * x);

                        case Stage.Second:
                            return -(((_d1 + _d2) / _d0) * x);

                        default:
                            return x;
                    }
            }

            return x;
        }

        private double Initialization1(double x)
        {
            // This switches on Order alone, so it serves both pass types. In the second-order
            // case, folding n2 into n1 and d2 into d1 is the general equation with the missing
            // second-previous input and output taken equal to the previous ones.
            _initialized_1 = true;
            switch (Order)
            {
                case Stage.First:
                    return (1 / _d0) * ((_n0 * x + _n1 * this._x1) - _d1 * _y1);

                case Stage.Second:
                    return ((1 / _d0) * ((_n0 * x + (_n1 + _n2) * _x1) - ((_d1 + _d2) * _y1)));
            }

            return x;
        }

        // Improves performance by putting the loop inside the class
        internal static void Forward(Pass p, Stage s, double period, double cutoff, ref double[] x, double[] fc = null)
        {
            // A new section is built on every call, so history starts empty. Per-sample cutoffs
            // apply only when fc has exactly x's length; any other fc is ignored and the fixed
            // cutoff is used.
            Butterworth filter = new Butterworth(p, s, period, cutoff);
            if (fc != null && x.Length == fc.Length)
            {
                for (int i = 0; i < x.Length; i++)
                {
                    filter.SetCoefficients(fc[i]);
                    x[i] = filter.Filter(x[i]);
                }
            }
            else
            {
                for (int i = 0; i < x.Length; i++)
                {
                    x[i] = filter.Filter(x[i]);
                }
            }
        }

        internal static void Reverse(Pass p, Stage s, double period, double cutoff, ref double[] x, double[] fc = null)
        {
            Butterworth filter = new Butterworth(p, s, period, cutoff);
            if (fc != null && x.Length == fc.Length)
            {
                // Walking from the last index to the first runs the history backward through the
                // data, which undoes the phase shift of a matching forward pass.
                for (int i = x.Length - 1; i >= 0; i--)
                {
                    filter.SetCoefficients(fc[i]);
                    x[i] = filter.Filter(x[i]);
                }
            }
            else
            {
                for (int i = x.Length - 1; i >= 0; i--)
                {
                    x[i] = filter.Filter(x[i]);
                }
            }
        }

        internal static void Reverse(Pass p, Stage s, double[] fc, ref double[] x)
        {
            // This overload reads fc with no length check, so fc must be at least as long as x.
            // The sample period is fixed, and the constructor cutoff is replaced at the first
            // sample.
            Butterworth filter = new Butterworth(p, s, 0.000333333, 0.0433);
            for (int i = x.Length - 1; i >= 0; i--)
            {
                filter.SetCoefficients(fc[i]);
                x[i] = filter.Filter(x[i]);
            }
        }

        internal static void ThirdOrderLowPass(double period, double cutoff, ref double[] z)
        {
            // Each section runs once forward and once backward, so their phase shifts cancel while
            // their magnitude responses multiply. The first- and second-order sections together
            // make third order in each direction.
            Forward(Pass.Low, Stage.First, period, cutoff, ref z);
            Reverse(Pass.Low, Stage.Second, period, cutoff, ref z);
            Reverse(Pass.Low, Stage.First, period, cutoff, ref z);
            Forward(Pass.Low, Stage.Second, period, cutoff, ref z);
        }

        internal static void ThirdOrderHighPass(double period, double cutoff, ref double[] z)
        {
            // Same four-pass pattern as the low-pass version, with high-pass sections.
            Forward(Pass.High, Stage.First, period, cutoff, ref z);
            Reverse(Pass.High, Stage.Second, period, cutoff, ref z);
            Reverse(Pass.High, Stage.First, period, cutoff, ref z);
            Forward(Pass.High, Stage.Second, period, cutoff, ref z);
        }
    }
}
