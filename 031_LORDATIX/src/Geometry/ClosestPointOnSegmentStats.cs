namespace LORDATIX.Geometry
{
	/// <summary>
	/// The point of a segment closest to a test point, and its distance from the test point.
	/// </summary>
	public struct ClosestPointOnSegmentStats
	{
		public double Distance;

		public PointD Intersection;
	}
}
