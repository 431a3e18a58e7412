/*
 * Settable horizontal and vertical page counts, each defaulting to one.
 */
namespace ZaldaTix.Common;

public class ChartPrintSetupModel
{
	public int HorizontalPageCount { get; set; } = 1;

	public int VerticalPageCount { get; set; } = 1;
}
