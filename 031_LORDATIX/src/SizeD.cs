/*
 * Holds a width and height pair as doubles with value equality: Equals, ==, != and the hash code
 * all compare both components exactly, and subtraction works component by component.
 */
using System;

namespace LORDATIX;

/// <summary>
/// A struct for storing size in double-precision floating point.
/// </summary>
public struct SizeD : IEquatable<SizeD>
{
	public double Width { get; set; }
	public double Height { get; set; }

	public SizeD(double afWidth,
				 double afHeight)
	{
		Width = afWidth;
		Height = afHeight;
	}

	public bool IsEmpty
	{
		get
		{
			// Empty only when both sides are exactly zero, so a size of (0, 5) is not empty.
			return ((Width == 0.0) && (Height == 0.0));
		}
	}

	public static SizeD operator -(SizeD size1,
								   SizeD size2)
	{
		// Component-wise, with negative results kept: (5, 3) minus (2, 4) gives (3, -1).
		return new SizeD(size1.Width - size2.Width, size1.Height - size2.Height);
	}

	public override string ToString()
	{
		return String.Format("{{Width={0},Height={1}}}", Width, Height);
	}

	public override bool Equals(object obj)
	{
		return obj is SizeD && this.Equals((SizeD)obj);
	}

	public override int GetHashCode()
	{
		return ((unchecked (17 * 31) + this.Width.GetHashCode()) * 31 + this.Height.GetHashCode());
	}

	public static bool operator ==(SizeD left,
								   SizeD right)
	{
		return left.Equals(right);
	}

	public static bool operator !=(SizeD left,
								   SizeD right)
	{
		return !(left == right);
	}

	public bool Equals(SizeD other)
	{
		return (this.Width == other.Width && this.Height == other.Height);
	}

	public static SizeD Subtract(SizeD left,
								 SizeD right)
	{
		return left - right;
	}
}
