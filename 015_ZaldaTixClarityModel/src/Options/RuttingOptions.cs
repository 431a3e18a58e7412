/*
 * Holds the inside and outside edge positions used for rutting, with fixed default values and no
 * stored unit.
 */
namespace ZaldaTix.Clarity.Model.Options
{
    public class RuttingOptions
    {
        public double InsideEdgePosition { get; set; } = 304.8;
        public double OutsideEdgePosition { get; set; } = 3962.4;
    }
}
