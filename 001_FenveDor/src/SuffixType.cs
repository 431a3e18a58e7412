/*
 * Three suffix kinds, none, a number or a date, coded 0 to 2.
 */
namespace FenveDor
{
    public enum SuffixType
    {
        None,

        Number,

        Date
    }
}
