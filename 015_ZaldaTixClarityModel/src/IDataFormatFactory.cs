/*
 * Produces the display format spec for either the metric or the US customary system.
 */
namespace ZaldaTix.Clarity.Model
{
    public interface IDataFormatFactory
    {
        DataFormatSpec CreateSpec(bool isMetric);
    }
}
