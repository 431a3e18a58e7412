/*
 * Serializable choice of None, Hold, Linear or CubicSpline bridging for texture data.
 */
using System;

namespace FenveDor
{
    [Serializable]
    public enum TextureBridging
    {
        None,

        Hold,

        Linear,

        CubicSpline
    }
}
