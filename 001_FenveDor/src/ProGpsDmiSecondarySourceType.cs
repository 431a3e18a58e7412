/*
 * Source types coded by the letters F, G, D, T and N, with Generic as 0.
 */
namespace FenveDor
{
    public enum ProGpsDmiSecondarySourceType
    {
        Generic = 0,

        FType = 'F',

        GType = 'G',

        DType = 'D',

        TType = 'T',

        NType = 'N'
    }
}
