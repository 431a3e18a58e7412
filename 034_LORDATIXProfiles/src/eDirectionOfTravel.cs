/*
 * Direction of travel codes; 0 means the direction is undefined.
 */
namespace LORDATIX.Profiles
{
    public enum eDirectionOfTravel : int { Undefined = 0, Forward = 1, Reverse = 2 }
}
