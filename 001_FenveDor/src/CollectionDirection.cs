/*
 * Two values, Positive and Negative, recording the direction data was collected in.
 */
namespace FenveDor
{
    public enum CollectionDirection
    {
        Positive,
        Negative
    }
}
