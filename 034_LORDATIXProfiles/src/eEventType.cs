/*
 * Event marker kinds, with paired start and stop codes for sections and ignored stretches.
 */
namespace LORDATIX.Profiles
{
    public enum eEventType : int
    {
        None = 0, Generic = 1, SectionStart = 2, SectionStop = 3, IgnoreStart = 4, IgnoreStop = 5, LeadIn = 6, LeadOut = 7
    }
}
