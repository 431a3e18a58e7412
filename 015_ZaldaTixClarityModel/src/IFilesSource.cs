/*
 * Lets callers watch a live list of file paths from a named location and rescan it on demand;
 * disposing it ends the watching.
 */
using System;
using System.Collections.ObjectModel;

namespace ZaldaTix.Clarity.Model
{
    public interface IFilesSource : IDisposable
    {
        ObservableCollection<string> FilePaths { get; }

        string FullName { get; }

        void Refresh();
    }
}
