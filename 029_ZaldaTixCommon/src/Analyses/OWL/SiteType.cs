/*
 * Wraps an OWL site type as an integer property, casting between the stored integer and
 * OwlSiteType and supplying display text for each type. SetValue raises the change notification
 * after storing, so listeners see the new type. ToString gives empty text for None and for any
 * value outside the enum.
 */
using LORDATIX.Properties;
using ZaldaTix.Languages;

namespace ZaldaTix.Common.Analyses.OWL
{
    /// <summary>
    /// Determines the type of site in an OWL Analysis
    /// </summary>
    public sealed class SiteType : TGInt32
    {
        public SiteType(int aiID)
        {
            ID = aiID;
            DataType = eDataType.DTInheritedInt32;

            moReady.Push(true);
        }

        public OwlSiteType GetValue()
        {
            return (OwlSiteType)(miValue);
        }

        public void SetValue(OwlSiteType Value)
        {
            miValue = (int)Value;
            OnValueChanged();
        }

        public override string ToString()
        {
            return ToString(GetValue());
        }

        public static string ToString(OwlSiteType Value)
        {
            switch (Value)
            {
                case OwlSiteType.None: return "";
                case OwlSiteType.Type1: return "Type I";
                case OwlSiteType.Type2: return "Type II";
                default: return "";
            }
        }
    }
}
