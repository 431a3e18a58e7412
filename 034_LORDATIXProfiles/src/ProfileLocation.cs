/*
 * A TGInt32 property named "ProfileLocation" that reads and writes its integer as an eChannelType,
 * marking a profile as left, right or center.
 */
namespace LORDATIX.Profiles
{
    public sealed class ProfileLocation : LORDATIX.Properties.TGInt32
    {
        //-------------------------------------------
        public ProfileLocation(int aiID) : base(aiID, "ProfileLocation") { }
        //-------------------------------------------
        public eChannelType GetValue() { return (eChannelType)this.miValue; }
        //-------------------------------------------
        public void SetValue(eChannelType Value)
        {
            // The value is stored before OnValueChanged is called, so listeners that read the
            // property see the new channel.
            this.miValue = (int)Value;
            this.OnValueChanged();
        }
        //-------------------------------------------
        public override string ToString()
        {
            return ProfileLocation.ToString(this.GetValue());
        }
        //-------------------------------------------
        public static string ToString(eChannelType Value)
        {
            // Undefined and unlisted values give an empty string. The labels are fixed English
            // text, not resource strings.
            switch (Value)
            {
                case (eChannelType.Center):
                    return "Center";
                case (eChannelType.Left):
                    return "Left";
                case (eChannelType.Right):
                    return "Right";
                default:
                    return "";
            }
        }
        //-------------------------------------------
    }
}
