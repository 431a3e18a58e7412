/*
 * Wraps the PG graph choice as an integer property, casting between the stored integer and
 * eViewType and mapping Simulation and Scallops to localized text; Undefined and any unknown value
 * give empty text. SetValue stores the integer without raising a change notification.
 */
using LORDATIX.Properties;
using ZaldaTix.Languages;

namespace ZaldaTix.Common.Analyses.PG
{
    /// <summary>
    /// Determines what type of profile graph to display in a PG Analysis
    /// </summary>
    public sealed class ViewType : TGInt32
    {
        public enum eViewType
        {
            Undefined = 0,
            Simulation = 1,
            Scallops = 2,
        }

        public ViewType(int aiID)
        {
            ID = aiID;
            DataType = eDataType.DTInheritedInt32;

            moReady.Push(true);
        }

        public eViewType GetValue()
        {
            return (eViewType)(miValue);
        }

        public void SetValue(eViewType Value)
        {
            miValue = (int)Value;
        }

        public override string ToString()
        {
            return ToString(GetValue());
        }

        public static string ToString(eViewType Value)
        {
            switch (Value)
            {
                case eViewType.Simulation: return Strings.Simulation;
                case eViewType.Scallops: return Strings.Scallops;
                default: return "";
            }
        }
    }
}
