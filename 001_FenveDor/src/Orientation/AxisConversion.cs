/*
 * Twenty-four byte-backed values, A through X, numbered 0 to 23; ImuSample passes D as both
 * arguments to Axis.Convert.
 */
namespace FenveDor.Orientation
{
    public enum AxisConversion : byte
    {
        A,

        B,

        C,

        D,

        E,

        F,

        G,

        H,

        I,

        J,

        K,

        L,

        M,

        N,

        O,

        P,

        Q,

        R,

        S,

        T,

        U,

        V,

        W,

        X
    }
}
