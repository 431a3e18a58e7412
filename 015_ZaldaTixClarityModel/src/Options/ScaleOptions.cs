/*
 * Stores a position together with its unit; Scale and DistanceCalculator write both back for
 * saving.
 */
using LORDATIX.Units;

namespace ZaldaTix.Clarity.Model.Options
{
    public class ScaleOptions
    {
        public float Position { get; set; }
        public UnitId PositionUnit { get; set; }
    }
}
