/*
 * Wraps a profilograph defect kind as an integer property, casting between the stored integer and
 * ePGDefectType. Bumps display as the localized Up text and dips as Down; None and any unknown
 * value give empty text. SetValue stores the integer without raising a change notification.
 */
using LORDATIX.Properties;
using ZaldaTix.Languages;

namespace ZaldaTix.Common.Analyses.PG
{
    public sealed class DefectType : TGInt32
    {
        public enum ePGDefectType
        {
            None = 0,
            Bump = 1,
            Dip = 2,
        }

        public DefectType(int aiID) : base(aiID) 
        {
        }

        public ePGDefectType GetValue()
        {
            return (ePGDefectType)(miValue);
        }

        public void SetValue(ePGDefectType Value)
        {
            miValue = (int)Value;
        }

        public override string ToString()
        {
            return ToString(GetValue());
        }

        public static string ToString(ePGDefectType Value)
        {
            switch (Value)
            {
                case ePGDefectType.Bump: return Strings.Up;
                case ePGDefectType.Dip: return Strings.Down;
                default: return "";
            }
        }
    }
}
