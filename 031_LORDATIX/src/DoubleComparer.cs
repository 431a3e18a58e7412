using System;

namespace LORDATIX
{
    /// <summary>
    /// Compares doubles for equality based on a specified tolerance.
    /// </summary>
    public sealed class DoubleComparer : System.Collections.Generic.IEqualityComparer<Double>
    {
        /// <summary>
        /// Tolerance.
        /// </summary>
        private double Tolerance { get; }

        /// <summary>
        /// Initializes a new instance with the specified tolerance.
        /// </summary>
        /// <param name="afTolerance">The largest difference at which two values are still considered equal.</param>
        public DoubleComparer(Double afTolerance)
        {
            // The tolerance is kept as given. With 0.01, the values 1.000 and 1.009 compare equal
            // but 1.000 and 1.02 do not. Zero demands an exact match, a negative tolerance matches
            // nothing, and NaN never equals anything.
            Tolerance = afTolerance;
        }

        /// <summary>
        /// Compares the specified values for equality.
        /// </summary>
        public bool Equals(Double x, Double y) => System.Math.Abs(x - y) <= Tolerance;

        /// <summary>
        /// Static method to compare the specified values for equality.
        /// </summary>
        /// <param name="x">Value of type [T] to compare.</param>
        /// <param name="y">Value of type [T] to compare.</param>
        /// <param name="tolerance">The smallest difference that x and y must differ by, to be considered equal.</param>
        /// <returns>true if the values differ by no more than the tolerance; otherwise false.</returns>
        public static bool Equals(double x, double y, double tolerance) => System.Math.Abs(x - y) <= tolerance;

        /// <summary>
        /// Returns the hashcode.
        /// </summary>
        /// <remarks>
        /// Equality within a tolerance is not transitive, so every value shares one hash code.
        /// </remarks>
        public int GetHashCode(Double obj) => 0;
    }
}
