/*
 * Positions coded 0 to 4; Undefined is 3, so the default value 0 is Left.
 */
namespace FenveDor
{
    public enum ePosition
    {
        Left = 0,
        Right = 1,
        Center = 2,
        Undefined = 3,
        Average = 4
    }
}
