/*
 * Picks speed or memory as the priority; ITextureData.ScaledRawData defaults to Memory.
 */
namespace FenveDor
{
    public enum TexturePointOptimization
    {
        Speed,
        Memory
    }
}
