using LORDATIX.Properties;
using ZaldaTix.Languages;

namespace ZaldaTix.Common.Analyses.PG
{
    /// <summary>
    /// Determines what data to display in Scallop profile graphs
    /// </summary>
    public sealed class ScallopViewType : TGInt32
    {
        /// <summary>
        /// Used for setting and getting the type of display data used by a Scallop
        /// profile graph
        /// </summary>
        public enum eScallopViewType
        {
            /// <summary>
            /// Integer values are stored in miValue, so renumbering changes how saved settings are
            /// read.
            /// </summary>
            Undefined = 0,
            Up = 1,
            Down = 2,
            All = 3,
        }

        public ScallopViewType(int aiID)
        {
            ID = aiID;
            DataType = eDataType.DTInheritedInt32;

            moReady.Push(true);
        }

        public eScallopViewType GetValue()
        {
            return (eScallopViewType)(miValue);
        }

        public void SetValue(eScallopViewType Value)
        {
            miValue = (int)Value;
        }

        public override string ToString()
        {
            return ToString(GetValue());
        }

        public static string ToString(eScallopViewType Value)
        {
            switch (Value)
            {
                case eScallopViewType.All: return Strings.All;
                case eScallopViewType.Down: return Strings.Down;
                case eScallopViewType.Up: return Strings.Up;
                // Undefined shows as an empty string.
                default: return "";
            }
        }
    }
}
