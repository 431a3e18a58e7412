/*
 * Three texture conversion methods, one per listed sensor model, coded 0 to 2.
 */
namespace FenveDor
{
    public enum TextureTypes
    {
        OPTOCATOR_125,
        OPTOCATOR_180,

        AR_550
    }
}
