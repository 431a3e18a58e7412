/*
 * An X/Y pair of doubles for charts, fixed once initialized.
 */
namespace ZaldaTix.Clarity;

public class ChartDataPoint
{
    public double X { get; init; }
    public double Y { get; init; }
}
