/*
 * Maps eContinuousType to localized text from Strings: short and long continuous get their own
 * strings, and any other value gives an empty string.
 */
using ZaldaTix.Languages;

namespace ZaldaTix.Common;

public static class ContinuousType
{
    #region Methods (1)

    // Public Methods (1) 

    public static string ToString(eContinuousType Value) => Value switch
    {
        eContinuousType.ShortContinuous => Strings.ShortContinuous,
        eContinuousType.LongContinuous => Strings.LongContinuous,
        _ => "",
    };

    #endregion Methods
}
