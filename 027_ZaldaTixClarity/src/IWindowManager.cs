/*
 * Contract for reading and restoring a WindowPlacement, each reporting success as a bool.
 */
namespace ZaldaTix.Clarity
{
    public interface IWindowManager
    {
        bool RestorePlacement(WindowPlacement placement);
        bool GetPlacement(out WindowPlacement placement);
    }
}
