/*
 * Mutable point with double coordinates that uses exact equality, and whose subtraction gives a
 * Vector2d.
 */
namespace LORDATIX
{
    /// <summary>
    /// Defines a point using floating-point coordinates.
    /// </summary>
    public struct PointD : System.IEquatable<PointD>
    {
        public double X { get; set; }
        public double Y { get; set; }
        public PointD(double afX, double afY) 
        {
            X = afX;
            Y = afY;
        }

        public void Offset(double afX, double afY)
        {
            X += afX;
            Y += afY;
        }

        /// <summary>
        /// For example, (5, 3) minus (2, 1) gives Vector2d(3, 2).
        /// </summary>
        public static Vector2d operator -(PointD point1, PointD point2) => new Vector2d(point1.X - point2.X, point1.Y - point2.Y);

        public override string ToString() => $"{{X={X},Y={Y}}}";

        /// <summary>
        /// IsEmpty needs both coordinates to be zero, while IsNotZero needs both to be non-zero, so
        /// (0, 4) is neither empty nor not zero.
        /// </summary>
        public bool IsEmpty => X == 0 && Y == 0;
        public bool IsNotZero => X != 0 && Y != 0;
        /// <summary>
        /// Only NaN is rejected; infinite coordinates count as valid.
        /// </summary>
        public bool IsValid => !double.IsNaN(X) && !double.IsNaN(Y);

        public override bool Equals(object obj)
        {
            if (!(obj is PointD)) return false;
            return Equals((PointD) obj);
        }
        public override int GetHashCode()
        {
            unchecked
            {
                int result = 17;
                result = result * 31 + this.X.GetHashCode();
                result = result * 31 + this.Y.GetHashCode();

                return result;
            }
        }

        public static bool operator ==(PointD left, PointD right) => left.Equals(right);
        public static bool operator !=(PointD left, PointD right) => !(left == right);

        /// <summary>
        /// Uses exact double comparison, so a point with a NaN coordinate is not equal to itself.
        /// </summary>
        public bool Equals(PointD other) => X == other.X && Y == other.Y;

        public static Vector2d Subtract(PointD left, PointD right) => left - right;
    }

}
