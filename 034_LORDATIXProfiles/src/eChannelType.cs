/*
 * Channel (profile location) codes, with 0 meaning undefined.
 */
namespace LORDATIX.Profiles
{
    public enum eChannelType : int { Undefined = 0, Left = 1, Right = 2, Center = 3}
}
