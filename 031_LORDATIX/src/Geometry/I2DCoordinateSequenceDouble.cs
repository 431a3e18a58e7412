/*
 * Gives the X and Y values of a point sequence by index, and its length.
 */
namespace LORDATIX.Geometry
{
	public interface I2DCoordinateSequenceDouble
	{
		double GetX(int index);

		double GetY(int index);

		int Length { get; }
	}
}
