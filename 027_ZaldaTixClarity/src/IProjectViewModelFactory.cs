/*
 * Contract for creating a ProjectViewModel from a path and the given Settings.
 */
namespace ZaldaTix.Clarity
{
    public interface IProjectViewModelFactory
    {
        ProjectViewModel CreateProjectViewModel(string path, Settings settings);
    }
}
