/*
 * Mutable rectangle stored as four separate edge values; nothing keeps Top and Bottom, or Left and
 * Right, in any order.
 */
namespace LORDATIX
{
    /// <summary>
    /// Defines a rectangle using floating-point coordinates.
    /// </summary>
    public struct RectangleD : System.IEquatable<RectangleD>
    {
        public double Top { get; set; }
        public double Bottom { get; set; }
        public double Right { get; set; }
        public double Left { get; set; }

        public override bool Equals(object obj)
        {
            if (!(obj is RectangleD))
                return false;

            return Equals((RectangleD) obj);
        }

        /// <summary>
        /// All four edges must be exactly equal, so a rectangle with a NaN edge never equals any
        /// rectangle.
        /// </summary>
        public bool Equals(RectangleD other) => Top == other.Top && Bottom == other.Bottom && Right == other.Right && Left == other.Left;

        public static bool operator ==(RectangleD left, RectangleD right) => left.Equals(right);
        public static bool operator !=(RectangleD left, RectangleD right) => !(left == right);

        public override int GetHashCode()
        {
            // Combines the edge hashes in the order Top, Bottom, Right, Left, starting from 17 and
            // multiplying by 31; unchecked lets the sum wrap around instead of throwing.
            unchecked
            {
                int result = 17;
                result = result * 31 + this.Top.GetHashCode();
                result = result * 31 + this.Bottom.GetHashCode();
                result = result * 31 + this.Right.GetHashCode();
                result = result * 31 + this.Left.GetHashCode();

                return result;
            }
        }
    }

}
