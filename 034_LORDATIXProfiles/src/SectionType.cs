/*
 * A TGInt32 property named "Type" that stores an eSectionType. It starts as Full and notifies
 * through OnValueChanged when set through SetValue.
 */
namespace LORDATIX.Profiles
{
    public sealed class SectionType:LORDATIX.Properties.TGInt32
    {
        //-------------------------------------------
        public SectionType(int aiID) : base(aiID, "Type")
        {
            // Written straight to miValue rather than through SetValue, so construction raises no
            // change notification.
            this.miValue = (int)eSectionType.Full;
        }

        //-------------------------------------------
        public eSectionType GetValue() { return (eSectionType)this.miValue; }

        //-------------------------------------------
        public void SetValue(eSectionType Value)
        {
            this.miValue = (int)Value;
            this.OnValueChanged();
        }

        //-------------------------------------------
        public override string ToString()
        {
            return SectionType.ToString(this.GetValue());
        }

        //-------------------------------------------
        public static string ToString(eSectionType Value)
        {
            // Ignore is shown as "Leave-out", the same wording JointType uses for its exclusion
            // notes.
            switch (Value)
            {
                case (eSectionType.Generic):
                    return "Generic";
                case (eSectionType.Ignore):
                    return "Leave-out";
                case (eSectionType.Full):
                    return "Full";
                default:
                    return "";
            }
        }
    }
}
