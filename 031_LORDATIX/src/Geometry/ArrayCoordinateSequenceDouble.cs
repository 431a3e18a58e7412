namespace LORDATIX.Geometry
{
	/// <summary>
	/// Wraps both arrays by reference. Length comes from x alone, so y must be at least as long.
	/// </summary>
	public class ArrayCoordinateSequenceDouble : I2DCoordinateSequenceDouble
	{
		private readonly double[] _x;
		private readonly double[] _y;

		public int Length => _x.Length;

		public ArrayCoordinateSequenceDouble(double[] x, double[] y)
		{
			_x = x;
			_y = y;
		}

		public double GetX(int index)
		{
			return _x[index];
		}

		public double GetY(int index)
		{
			return _y[index];
		}
	}
}
