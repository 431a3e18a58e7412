/*
 * A TGInt32 property that exposes its integer as an eJointNote and gives fixed English labels for
 * display.
 */
namespace LORDATIX.Profiles
{
    public class JointType : LORDATIX.Properties.TGInt32
    {
        /// <summary>
        /// Unlike the other typed properties in these files, the base receives only the id and no
        /// name.
        /// </summary>
        public JointType(int id) : base(id)
        {
        }

        //-------------------------------------------
        public eJointNote GetValue() { return (eJointNote)miValue; }
        //-------------------------------------------
        public void SetValue(eJointNote value) { miValue = (int)value; }

        //-------------------------------------------
        public override string ToString()
        {
            return JointType.ToString(this.GetValue());
        }
        //-------------------------------------------
        public static string ToString(eJointNote value)
        {
            // The "leave-out" wording matches SectionType's label for eSectionType.Ignore. None
            // and unlisted values return an empty string.
            switch (value)
            {
                case (eJointNote.Joint):
                    return "Joint";
                case (eJointNote.Crack):
                    return "Crack";
                case (eJointNote.ExclusionJoint):
                    return "Joint in leave-out";
                case (eJointNote.ExclusionCrack):
                    return "Crack in leave-out";
                default:
                    return "";
            }
        }
    }
}
