/*
 * Wraps the OWL view choice as an integer property, casting between the stored integer and
 * OwlViewType and mapping each view to localized text, with the Results view labelled by the WIM
 * locations string. Unlike the site type, SetValue here stores the integer without raising a
 * change notification.
 */
using LORDATIX.Properties;
using ZaldaTix.Languages;

namespace ZaldaTix.Common.Analyses.OWL
{
    /// <summary>
    /// Determines what type of view to display in an OWL Analysis
    /// </summary>
    public sealed class ViewType : TGInt32
    {
        public ViewType(int aiID)
        {
            ID = aiID;
            DataType = eDataType.DTInheritedInt32;

            moReady.Push(true);
        }

        public OwlViewType GetValue()
        {
            return (OwlViewType)(miValue);
        }

        public void SetValue(OwlViewType Value)
        {
            miValue = (int)Value;
        }

        public override string ToString()
        {
            return ToString(GetValue());
        }

        public static string ToString(OwlViewType Value)
        {
            switch (Value)
            {
                case OwlViewType.Inputs: return Strings.Inputs;
                case OwlViewType.Results: return Strings.WIMLocations;
                case OwlViewType.Grinding: return Strings.Grinding;
                default: return "";
            }
        }
    }
}
