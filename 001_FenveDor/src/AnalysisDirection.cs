/*
 * Two values, Forward and Reverse, selecting which way an analysis runs.
 */
namespace FenveDor
{
    public enum AnalysisDirection
    {
        Forward,
        Reverse
    }
}
