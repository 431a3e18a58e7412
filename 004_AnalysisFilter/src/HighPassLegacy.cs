/*
 * Streams samples through a recursive high-pass: a second-order section with delays _wh1_1 and
 * _wh2_1 feeds a first-order section with delay _wwh1_1. The coefficients are set by a constructor
 * or SetFilter. Every filtering method reads and advances the same delay fields and nothing resets
 * them, so each output depends on all earlier calls. InitializeFilter can pre-load the delays with
 * a ramp, and a ReverseFilter after ForwardFilter carries on from the state at the array's end.
 */
using System;
using System.Collections.Generic;

namespace Analysis.Filter
{
    public class HighPassLegacy
    {
        private double _filh;
        private double _yStep;
        private double _wch;
        private double _srh;
        private double _ch;
        /// <summary>
        /// Delay values start at zero.
        /// </summary>
        private double _wh1_1;
        private double _wh2_1;
        private double _wwh1_1;
        private double _wh3_1;
        /// <summary>
        /// _qh_1 = 1/((1+c)(1+c+c²)) scales each input. _bh1_1, _bh2_1 and _bbh1_1 are feedback
        /// terms, and _ah1_1 = −2 and _aah1_1 = −1 are numerator terms.
        /// </summary>
        private double _qh_1;
        private double _bh1_1;
        private double _bh2_1;
        private double _wwh2_1;
        private double _bbh1_1;
        private double _ah1_1;
        private double _aah1_1;
        private double _filter;

        /// <summary>
        /// _srh here is the reciprocal of samplespacing, so the tangent angle is
        /// π·_wch·samplespacing. _wch falls as SpeedMph rises and grows with Filter.
        /// </summary>
        public HighPassLegacy(double samplespacing, double Filter, double SpeedMph)
        {

            _filter = Filter;


            _wch = 1 / (2 * (Math.PI / Filter) * (SpeedMph * 5280 / 3600));
            _srh = 1 / samplespacing;
            _ch = Math.Tan(Math.PI * _wch / _srh);

            _wh1_1 = 0;
            _wh2_1 = 0;
            _wwh1_1 = 0;
            _qh_1 = 1 / (1 + _ch) * (1 / (1 + _ch + _ch * _ch));
            _ah1_1 = -2;
            _bh1_1 = (2 * (_ch * _ch) - 2) / (1 + _ch + _ch * _ch);
            _bh2_1 = (1 - _ch + _ch * _ch) / (1 + _ch + _ch * _ch);
            _aah1_1 = -1;
            _bbh1_1 = (_ch - 1) / (1 + _ch);
        }

        /// <summary>
        /// _srh here is Samplespacing itself, so the angle is π·0.8633841/(Filter·Samplespacing).
        /// Example: Filter 10 and Samplespacing 1 give _ch ≈ 0.278 and _qh_1 ≈ 0.577.
        /// </summary>
        public HighPassLegacy(double Samplespacing, double Filter)
        {

            _wch = 1 / (Filter / 0.8633841);
            _srh = Samplespacing;
            _ch = Math.Tan(Math.PI * _wch / _srh);
            _wh1_1 = 0;
            _wh2_1 = 0;
            _wwh1_1 = 0;
            _qh_1 = 1 / (1 + _ch) * (1 / (1 + _ch + _ch * _ch));
            _ah1_1 = -2;
            _bh1_1 = (2 * (_ch * _ch) - 2) / (1 + _ch + _ch * _ch);
            _bh2_1 = (1 - _ch + _ch * _ch) / (1 + _ch + _ch * _ch);
            _aah1_1 = -1;
            _bbh1_1 = (_ch - 1) / (1 + _ch);
        }


        /// <summary>
        /// Resets the filter using a new filter value.
        /// </summary>
        /// <param name="Filter"></param>
        public void SetFilter(double Filter)
        {
            // Coefficients are rebuilt only when the derived _wch differs. The delay state is
            // kept, so filtering continues across the change without restarting, using whichever
            // _srh the constructor stored.
            if ((1 / (Filter / 0.8633841)) != _wch)
            {
                _wch = 1 / (Filter / 0.8633841);
                _ch = Math.Tan(Math.PI * _wch / _srh);
                _qh_1 = 1 / (1 + _ch) * (1 / (1 + _ch + _ch * _ch));
                _ah1_1 = -2;
                _bh1_1 = (2 * (_ch * _ch) - 2) / (1 + _ch + _ch * _ch);
                _bh2_1 = (1 - _ch + _ch * _ch) / (1 + _ch + _ch * _ch);
                _aah1_1 = -1;
                _bbh1_1 = (_ch - 1) / (1 + _ch);
            }

        }

        /// <summary>
        /// Initialize the ramping process.
        /// </summary>
        /// <param name="startingpoint"></param>
        /// <param name="ramplength"></param>
        public void InitializeFilter(double startingpoint, double ramplength)
        {
            // Feeds the inputs 0, step, 2·step and so on, discarding the outputs and starting from
            // the current state. Example: startingpoint 5 and ramplength 5 feed 0, 1, 2, 3, 4.
            // With ramplength 0 the loop does not run, and a fractional ramplength rounds the
            // count up.
            double step = 0;
            _yStep = startingpoint / ramplength;
            for (int I = 0; I < ramplength; I++)
            {
                _wh3_1 = step * _qh_1 - _bh1_1 * _wh2_1 - _bh2_1 * _wh1_1;
                _filh = _wh3_1 + _ah1_1 * _wh2_1 + _wh1_1;
                _wh1_1 = _wh2_1;
                _wh2_1 = _wh3_1;
                _wwh2_1 = _filh - _bbh1_1 * _wwh1_1;
                _filh = _wwh2_1 + _aah1_1 * _wwh1_1;
                _wwh1_1 = _wwh2_1;
                step = step + _yStep;
            }
        }

        /// <summary>
        /// Filters one sequential point.
        /// </summary>
        /// <param name="y"></param>
        /// <returns></returns>
        public double Filter(double y)
        {
            // y passes through unchanged when 1/_wch is not positive, that is when _wch is
            // negative or NaN. A zero _wch gives positive infinity and still filters.
            if (collection_filter_ft > 0)
            {
                // The second-order output is w3 − 2·w2 + w1, and the first-order stage then gives
                // ww2 − ww1. Both numerators sum to zero, so a constant input settles to zero
                // output.
                _wh3_1 = y * _qh_1 - _bh1_1 * _wh2_1 - _bh2_1 * _wh1_1;
                _filh = _wh3_1 + _ah1_1 * _wh2_1 + _wh1_1;
                _wh1_1 = _wh2_1;
                _wh2_1 = _wh3_1;
                _wwh2_1 = _filh - _bbh1_1 * _wwh1_1;
                _filh = _wwh2_1 + _aah1_1 * _wwh1_1;
                _wwh1_1 = _wwh2_1;
                return _filh;
            }
            else
            {
                return y;
            }

        }

        /// <summary>
        /// This overload has no bypass test. It shares the same state, so mixing it with the double
        /// overload continues one sequence.
        /// </summary>
        public float Filter(float y)
        {
            _wh3_1 = y * _qh_1 - _bh1_1 * _wh2_1 - _bh2_1 * _wh1_1;
            _filh = _wh3_1 + _ah1_1 * _wh2_1 + _wh1_1;
            _wh1_1 = _wh2_1;
            _wh2_1 = _wh3_1;
            _wwh2_1 = _filh - _bbh1_1 * _wwh1_1;
            _filh = _wwh2_1 + _aah1_1 * _wwh1_1;
            _wwh1_1 = _wwh2_1;
            return (float)_filh;
        }

        /// <summary>
        /// Filters a list sequentially.
        /// </summary>
        /// <param name="y"></param>
        public void ForwardFilter(ref List<double> y)
        {
            // Each output replaces the list slot its input came from.
            for (int I = 0; I < y.Count; I++)
            {
                _wh3_1 = y[I] * _qh_1 - _bh1_1 * _wh2_1 - _bh2_1 * _wh1_1;
                _filh = _wh3_1 + _ah1_1 * _wh2_1 + _wh1_1;
                _wh1_1 = _wh2_1;
                _wh2_1 = _wh3_1;
                _wwh2_1 = _filh - _bbh1_1 * _wwh1_1;
                _filh = _wwh2_1 + _aah1_1 * _wwh1_1;
                _wwh1_1 = _wwh2_1;
                y[I] = _filh;
            }
        }
        /// <summary>
        /// Filters an array sequentially.
        /// </summary>
        /// <param name="y"></param>
        public void ForwardFilter(ref double[] y)
        {
            for (int I = 0; I < y.Length; I++)
            {
                _wh3_1 = y[I] * _qh_1 - _bh1_1 * _wh2_1 - _bh2_1 * _wh1_1;
                _filh = _wh3_1 + _ah1_1 * _wh2_1 + _wh1_1;
                _wh1_1 = _wh2_1;
                _wh2_1 = _wh3_1;
                _wwh2_1 = _filh - _bbh1_1 * _wwh1_1;
                _filh = _wwh2_1 + _aah1_1 * _wwh1_1;
                _wwh1_1 = _wwh2_1;
                y[I] = _filh;
            }

        }
        /// <summary>
        /// Filters an array sequentially in place. Returns the same array.
        /// </summary>
        /// <param name="y"></param>
        public double[] ForwardFilter(double[] y)
        {
            // Changes the caller's array and returns that same reference.
            for (int I = 0; I < y.Length; I++)
            {
                _wh3_1 = y[I] * _qh_1 - _bh1_1 * _wh2_1 - _bh2_1 * _wh1_1;
                _filh = _wh3_1 + _ah1_1 * _wh2_1 + _wh1_1;
                _wh1_1 = _wh2_1;
                _wh2_1 = _wh3_1;
                _wwh2_1 = _filh - _bbh1_1 * _wwh1_1;
                _filh = _wwh2_1 + _aah1_1 * _wwh1_1;
                _wwh1_1 = _wwh2_1;
                y[I] = _filh;
            }
            return y;
        }

        /// <summary>
        /// Filters the arrray in reverse sequence.
        /// </summary>
        /// <param name="y"></param>
        public void ReverseFilter(ref double[] y)
        {

            // Walks from the last index to the first, continuing from the existing state rather
            // than restarting at the array end.
            for (int I = y.Length - 1; I > -1; I--)
            {
                _wh3_1 = y[I] * _qh_1 - _bh1_1 * _wh2_1 - _bh2_1 * _wh1_1;
                _filh = _wh3_1 + _ah1_1 * _wh2_1 + _wh1_1;
                _wh1_1 = _wh2_1;
                _wh2_1 = _wh3_1;
                _wwh2_1 = _filh - _bbh1_1 * _wwh1_1;
                _filh = _wwh2_1 + _aah1_1 * _wwh1_1;
                _wwh1_1 = _wwh2_1;
                y[I] = _filh;
            }
        }

        /// <summary>
        /// Filters the arrray in reverse sequence in place. Returns the same array.
        /// </summary>
        /// <param name="y"></param>
        public double[] ReverseFilter(double[] y)
        {

            for (int I = y.Length - 1; I > -1; I--)
            {
                _wh3_1 = y[I] * _qh_1 - _bh1_1 * _wh2_1 - _bh2_1 * _wh1_1;
                _filh = _wh3_1 + _ah1_1 * _wh2_1 + _wh1_1;
                _wh1_1 = _wh2_1;
                _wh2_1 = _wh3_1;
                _wwh2_1 = _filh - _bbh1_1 * _wwh1_1;
                _filh = _wwh2_1 + _aah1_1 * _wwh1_1;
                _wwh1_1 = _wwh2_1;
                y[I] = _filh;
            }
            return y;
        }
        /// <summary>
        /// Filters the list in reverse sequence.
        /// </summary>
        /// <param name="y"></param>
        public void ReverseFilter(ref List<double> y)
        {

            for (int I = y.Count - 1; I > -1; I--)
            {
                _wh3_1 = y[I] * _qh_1 - _bh1_1 * _wh2_1 - _bh2_1 * _wh1_1;
                _filh = _wh3_1 + _ah1_1 * _wh2_1 + _wh1_1;
                _wh1_1 = _wh2_1;
                _wh2_1 = _wh3_1;
                _wwh2_1 = _filh - _bbh1_1 * _wwh1_1;
                _filh = _wwh2_1 + _aah1_1 * _wwh1_1;
                _wwh1_1 = _wwh2_1;
                y[I] = _filh;
            }
        }
        /// <summary>
        /// Gets the filter roughness setting in feet. This property does not represent feet for this filter.
        /// </summary>
        public double collection_filter_ft
        {
            get
            {
                // This is Filter/0.8633841 with the two-argument constructor, and
                // 2·(π/Filter)·SpeedMph·5280/3600 with the three-argument one.
                return 1.0 / _wch;
            }
        }
    }
}
