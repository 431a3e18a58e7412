/*
 * Advances a running velocity and displacement by one step per call, from the given step length
 * and acceleration, and returns the displacement accumulated so far.
 */
namespace Analysis.Profile
{
    /// <summary>
    /// Integrates acceleration into displacement without filtering.<para></para>
    /// </summary>
    internal class Accelerometer
    {
        private double _displacement;

        private double _velocity;

        internal Accelerometer()
        {

        }

        internal double Integration(double time, double acceleration)
        {
            _velocity += acceleration * time;
            // From rest, time 0.1 and acceleration 2 give velocity 0.2, then displacement 0.2·0.1
            // + 0.5·2·0.01 = 0.03.
            _displacement += _velocity * time + 0.5 * acceleration * (time * time);
            return _displacement;
        }
    }
}
