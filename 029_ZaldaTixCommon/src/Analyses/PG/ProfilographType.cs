/*
 * Wraps the profilograph kind as an integer property, casting between the stored integer and
 * eProfilographType and giving localized names for the fixed wheel types. Filter uses the kind to
 * pick built-in wheel offsets for Wheels2, Wheels6 and Wheels12. Undefined and Custom give empty
 * text and keep whatever offsets were set.
 */
using LORDATIX.Properties;
using ZaldaTix.Languages;

namespace ZaldaTix.Common.Analyses.PG
{
    /// <summary>
    /// Determines the type of profilograph being used to calculate a PI.
    /// </summary>
    public sealed class ProfilographType : TGInt32
    {
        public enum eProfilographType
        {
            Undefined = 0,
            Custom = 1,
            Wheels2 = 2,
            Wheels6 = 3,
            Wheels12 = 4,
        }

        /// <summary>
        /// The parameterless form, which Filter uses, starts at Custom, so caller-supplied wheel
        /// offsets are kept.
        /// </summary>
        public ProfilographType()
            : base(0)
        {
            SetValue(eProfilographType.Custom);
        }

        public ProfilographType(int aiID)
        {
            ID = aiID;
            DataType = eDataType.DTInheritedInt32;

            moReady.Push(true);
        }

        public eProfilographType GetValue()
        {
            return (eProfilographType)(miValue);
        }

        public void SetValue(eProfilographType Value)
        {
            miValue = (int)Value;
        }

        public override string ToString()
        {
            return ToString(GetValue());
        }

        public static string ToString(eProfilographType Value)
        {
            switch (Value)
            {
                case eProfilographType.Wheels12: return Strings.ProfilographType12;
                case eProfilographType.Wheels2: return Strings.ProfilographType2;
                case eProfilographType.Wheels6: return Strings.ProfilographType6;
                default: return "";
            }
        }
    }
}
