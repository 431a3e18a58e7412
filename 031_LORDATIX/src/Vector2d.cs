/*
 * Holds a 2D vector of doubles with exact value equality, Euclidean length, dot product, and
 * component-wise addition and multiplication. Adding a PointD to a vector yields a point. The
 * named static Add and Multiply methods forward to the matching operators.
 */
using System;

namespace LORDATIX;

/// <summary>
/// A structure for representing 2 dimensional vectors using double-precision floating point.
/// </summary>
public struct Vector2d : IEquatable<Vector2d>
{
	public double X;
	public double Y;
		
	public Vector2d(double aX, double aY)
	{
		X = aX;
		Y = aY;
	}

	public double Length()
	{
		// Euclidean length, so (3, 4) gives 5.
		return Math.Sqrt(X * X + Y * Y);
	}

	public static double Dot(Vector2d value1, Vector2d value2)
	{
		return value1.X * value2.X + value1.Y * value2.Y;
	}

	public static Vector2d Multiply(Vector2d left, Vector2d right)
	{
		return left * right;
	}

	public static Vector2d Multiply(Vector2d left, double right)
	{
		return left * right;
	}

	public static Vector2d Multiply(double left, Vector2d right)
	{
		return left * right;
	}

	/// <summary>
	/// Component-wise, not a dot product: (2, 3) * (4, 5) gives (8, 15).
	/// </summary>
	public static Vector2d operator *(Vector2d left, Vector2d right)
	{
		return new Vector2d(left.X * right.X, left.Y * right.Y);
	}

	public static Vector2d operator *(double left, Vector2d right)
	{
		// The scalar is spread into (s, s) and multiplied component-wise, so 2 * (1, 3) gives (2,
		// 6).
		return new Vector2d(left, left) * right;
	}

	public static Vector2d operator *(Vector2d left, double right)
	{
		return left * new Vector2d(right, right);
	}

	#region Add
	// PointD + Vector2D --> PointD
	// Vector2D + PointD --> PointD

	/// <summary>
	/// Adds a vector and a point to produce a new point.
	/// </summary>
	/// <param name="vector"></param>
	/// <param name="point"></param>
	/// <returns></returns>
	public static PointD operator +(Vector2d vector, PointD point)
	{
		// Both operand orders give the same point: vector (1, 2) plus point (10, 20) is point (11,
		// 22).
		return new PointD(point.X + vector.X, point.Y + vector.Y);
	}

	public static PointD operator +(PointD point, Vector2d vector)
	{
		return new PointD(point.X + vector.X, point.Y + vector.Y);
	}
	#endregion

	public override bool Equals(object obj)
	{
		if (!(obj is Vector2d))
		{
			return false;
		}
		return Equals((Vector2d)obj);
	}

	public override int GetHashCode()
	{
		return (((unchecked(17 * 31) + X.GetHashCode()) * 31) + Y.GetHashCode());
	}

	public static bool operator ==(Vector2d left, Vector2d right)
	{
		return left.Equals(right);
	}

	public static bool operator !=(Vector2d left, Vector2d right)
	{
		return !(left == right);
	}

	public static Vector2d operator +(Vector2d left, Vector2d right)
	{
		return new Vector2d(left.X + right.X, left.Y + right.Y);
	}

	public bool Equals(Vector2d other)
	{
		// Compares exactly with no tolerance, so vectors that differ only by rounding are unequal.
		return X == other.X && Y == other.Y;
	}

	public static Vector2d Add(Vector2d left, Vector2d right)
	{
		return left + right;
	}
}
