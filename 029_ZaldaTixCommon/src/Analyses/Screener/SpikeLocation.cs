/*
 * Stores a start and stop index pair that cannot change after construction.
 */
namespace ZaldaTix.Common.Analyses.Screener;

public class SpikeLocation
{
	public int StartIndex { get; }

	public int StopIndex { get; }

	public SpikeLocation(int startIndex, int stopIndex)
	{
		StartIndex = startIndex;
		StopIndex = stopIndex;
	}
}
