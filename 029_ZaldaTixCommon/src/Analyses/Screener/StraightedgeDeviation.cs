/*
 * A straightedge run with inclusive start and stop indices into the deviation array, tagged as a
 * High or Low response.
 */
namespace ZaldaTix.Common.Analyses.Screener
{
    public class StraightedgeDeviation : Segment2
    {
        public StraightedgeResponseType ResponseType { get; }

        public StraightedgeDeviation(int startIndex, int stopIndex, StraightedgeResponseType responseType) : base(startIndex, stopIndex)
        {
            ResponseType = responseType;
        }
    }
}
