/*
 * Holds an immutable start and stop index pair, fixed at construction.
 */
namespace ZaldaTix.Common.Analyses.Screener;

public class RoughnessLocation
{
	public int StartIndex { get; }

	public int StopIndex { get; }

	public RoughnessLocation(int startIndex, int stopIndex)
	{
		StartIndex = startIndex;
		StopIndex = stopIndex;
	}
}
