/*
 * Contract for creating ViewSettings, either with no arguments or from a path.
 */
namespace ZaldaTix.Clarity
{
    public interface IViewSettingsFactory
    {
        ViewSettings Create();
        ViewSettings Create(string path);
    }
}
