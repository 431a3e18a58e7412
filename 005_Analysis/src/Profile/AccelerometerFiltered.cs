/*
 * Integrates acceleration into displacement one step per call. Acceleration goes through a
 * first-order high-pass before it feeds velocity, and velocity goes through a second-order
 * high-pass before it feeds displacement. Each filter keeps its own history across calls.
 */
namespace Analysis.Profile
{
    internal class AccelerometerFiltered
    {
        private double _displacement;

        private double _velocity;

        private Butterworth _hpfS1;
        private Butterworth _hpfS2;

        /// <summary>
        /// If either argument is not positive, the filters stay null and Integration falls back to
        /// the raw values through the ?? operators.
        /// </summary>
        internal AccelerometerFiltered(double hpSamplePeriod = 0.000333333, double hpfHz = 0.0422)
        {
            // Initialize high pass filter
            if (hpSamplePeriod > 0 && hpfHz > 0)
            {
                _hpfS1 = new Butterworth(Pass.High, Stage.First, hpSamplePeriod, hpfHz);
                _hpfS2 = new Butterworth(Pass.High, Stage.Second, hpSamplePeriod, hpfHz);
            }
        }

        internal double Integration(double time, double acceleration, double fc = -1)
        {
            // Only a positive fc retunes both stages, for this sample and later ones; the default
            // −1 keeps the last cutoff.
            if (fc > 0)
            {
                _hpfS1?.SetCoefficients(fc);
                _hpfS2?.SetCoefficients(fc);
            }

            // Reference Note DoTi189
            var acceleration_hp = _hpfS1?.Filter(acceleration) ?? acceleration;
            _velocity += acceleration_hp * time;
            // Only the value used for displacement is filtered; the _velocity accumulator keeps
            // the unfiltered sum.
            var velocity_hp = _hpfS2?.Filter(_velocity) ?? _velocity;
            _displacement += velocity_hp * time + 0.5 * acceleration_hp * (time * time);
            return _displacement;
        }
    }
}
