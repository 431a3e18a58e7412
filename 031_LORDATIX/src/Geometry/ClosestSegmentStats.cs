using System;

namespace LORDATIX.Geometry
{
	/// <summary>
	/// Describes the closest segment of a path to a point.
	/// </summary>
	public struct ClosestSegmentStats : IComparable<ClosestSegmentStats>
	{
		public int StartIndex;
		public int StopIndex;

		public double IntersectionDistanceFromStart;
		public ClosestPointOnSegmentStats ClosestPointStats;

		/// <summary>
		/// Orders by StartIndex, then by distance from the start. StopIndex and ClosestPointStats do
		/// not affect the order. A NaN distance compares as equal.
		/// </summary>
		public int CompareTo(ClosestSegmentStats other)
		{
			if (StartIndex != other.StartIndex)
			{
				return StartIndex - other.StartIndex;
			}

			double lfDeltaDistance = IntersectionDistanceFromStart - other.IntersectionDistanceFromStart;
			if (lfDeltaDistance < 0)
			{
				return -1;
			}

			return lfDeltaDistance > 0 ? 1 : 0;
		}
	}
}
