/*
 * Stores a grinding direction as the integer value of a TGInt32 property. GetValue and SetValue
 * convert between that integer and eGrindingDirection, and ToString turns it into a localized
 * label for display.
 */
using ZaldaTix.Languages;
using LORDATIX.Properties;

namespace ZaldaTix.Common.Analyses.Grinding;

public sealed class GrindingDirection : TGInt32
{
    public GrindingDirection(int aiID)
        : base(aiID, "")
    {
        DataType = eDataType.DTInheritedInt32;
        moReady.Push(true);
    }

    public eGrindingDirection GetValue()
    {
        return (eGrindingDirection)miValue;
    }

    public void SetValue(eGrindingDirection Value)
    {
        miValue = (int)Value;
    }

    /// <summary>
    /// Maps each of the six directions to its localized text; any other stored integer gives an
    /// empty string.
    /// </summary>
    public override string ToString()
    {
        return GetValue() switch
        {
            eGrindingDirection.Forward => Strings.Forward,
            eGrindingDirection.ForwardForward => Strings.ForwardForward,
            eGrindingDirection.ForwardReverse => Strings.ForwardReverse,
            eGrindingDirection.Reverse => Strings.Reverse,
            eGrindingDirection.ReverseForward => Strings.ReverseForward,
            eGrindingDirection.ReverseReverse => Strings.ReverseReverse,
            _ => "",
        };
    }
}
