/*
 * Joint note kinds; JointCollection's spacing calculation counts only Joint.
 */
namespace LORDATIX.Profiles
{
    public enum eJointNote : int
    {
        None = 0,
        Joint = 1,
        Crack = 2,
        ExclusionJoint = 3,
        ExclusionCrack = 4
    }
}
