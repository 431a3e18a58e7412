using System;

namespace LORDATIX
{
    /// <summary>
    /// Compares floats for equality based on a specified tolerance.
    /// </summary>
    public sealed class SingleComparer : System.Collections.Generic.IEqualityComparer<Single>
    {
        /// <summary>
        /// Tolerance
        /// </summary>
        private float Tolerance { get; }

        /// <summary>
        /// Initializes a new instance with the specified tolerance.
        /// </summary>
        /// <param name="afTolerance">The largest difference at which two values are still considered equal.</param>
        public SingleComparer(Single afTolerance) => Tolerance = afTolerance;

        /// <summary>
        /// Compares the specified values for equality.
        /// </summary>
        public bool Equals(Single x, Single y) => System.Math.Abs(x - y) <= Tolerance;

        /// <summary>
        /// Static method to compare the specified values for equality.
        /// </summary>
        /// <param name="x">Value of type [T] to compare.</param>
        /// <param name="y">Value of type [T] to compare.</param>
        /// <param name="tolerance">The smallest difference that x and y must differ by, to be considered equal.</param>
        public static bool Equals(float x, float y, float tolerance) => System.Math.Abs(x - y) <= tolerance;

        /// <summary>
        /// Returns the hashcode.
        /// </summary>
        public int GetHashCode(Single obj) => 0;
    }
}
