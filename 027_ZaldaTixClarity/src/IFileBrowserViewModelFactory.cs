/*
 * Contract for creating a FileBrowserViewModel from a given DirectorySource.
 */
using ZaldaTix.Clarity.Model;

namespace ZaldaTix.Clarity
{
    public interface IFileBrowserViewModelFactory
    {
        FileBrowserViewModel CreateFileBrowserViewModel(DirectorySource source);
    }
}
