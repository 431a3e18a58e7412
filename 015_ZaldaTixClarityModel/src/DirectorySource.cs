/*
 * Keeps an observable list of the supported image and data files in one directory and keeps that
 * list current from file-system events. Refresh rebuilds the list from a scan of the directory; it
 * is not called by the constructor, so the list stays empty until a caller runs it. Create, delete
 * and rename events are routed through OnContext onto the thread that built the source, and the
 * add paths check for duplicates because an event and a Refresh can both report the same file.
 * Disposing stops the watcher.
 */
using System;
using System.Collections.ObjectModel;
using System.IO;
using System.Threading;

namespace ZaldaTix.Clarity.Model
{
    public class DirectorySource : IFilesSource
    {
        private bool disposedValue;

        private FileSystemWatcher Watcher { get; }
        private SynchronizationContext Context { get; }

        public ObservableCollection<string> FilePaths { get; }
        public string FullName { get; }

        public DirectorySource(string path)
        {
            FullName = path;
            FilePaths = new ObservableCollection<string>();
            // Watcher events come on pool threads; they change FilePaths on the thread that made
            // this source (the UI thread in the viewer), one at a time with Refresh.
            Context = SynchronizationContext.Current;

            // With only FileName in the filter, writes to a file's contents are not reported;
            // creates, deletes and renames are. Subdirectories are not watched.
            Watcher = new FileSystemWatcher(path)
            {
                NotifyFilter = NotifyFilters.FileName
            };

            // Changed is the one event wired straight to its handler, without OnContext, and its
            // handler does nothing.
            Watcher.Changed += Watcher_Changed;
            Watcher.Created += (sender, e) => OnContext(() => Watcher_Created(sender, e));
            Watcher.Deleted += (sender, e) => OnContext(() => Watcher_Deleted(sender, e));
            Watcher.Renamed += (sender, e) => OnContext(() => Watcher_Renamed(sender, e));

            Watcher.Filter = "*.*";
            Watcher.EnableRaisingEvents = true;
        }

        private void Watcher_Renamed(object sender, RenamedEventArgs e)
        {
            // Listed paths are renamed or dropped by the new extension; a file renamed into a
            // supported extension is added.
            Rename(e.OldFullPath, e.FullPath);
        }

        private void Watcher_Deleted(object sender, FileSystemEventArgs e)
        {
            // Removing a path that is not listed, such as a deleted file of an unsupported type,
            // leaves the list as it was.
            FilePaths.Remove(e.FullPath);
        }

        private void Watcher_Created(object sender, FileSystemEventArgs e)
        {
            string path = e.FullPath;

            // Validate file type; a path that Refresh has already found is not added again.
            if (IsValidFileType(path) && !FilePaths.Contains(path))
            {
                FilePaths.Add(path);
            }
        }

        private void Watcher_Changed(object sender, FileSystemEventArgs e)
        {
        }

        /// <summary>
        /// With no synchronization context, as on a plain console or test thread, the change runs
        /// at once on the watcher's thread; otherwise Post queues it and returns without waiting.
        /// </summary>
        private void OnContext(Action change)
        {
            if (Context == null)
            {
                change();
            }
            else
            {
                Context.Post(_ => change(), null);
            }
        }

        /// <summary>
        /// The disposed flag makes repeated Dispose calls harmless, and the watcher is disposed
        /// only on the explicit path, not from a finalizer.
        /// </summary>
        protected virtual void Dispose(bool disposing)
        {
            if (!disposedValue)
            {
                if (disposing)
                {
                    Watcher?.Dispose();
                }
                disposedValue = true;
            }
        }

        public void Dispose()
        {
            Dispose(disposing: true);
            GC.SuppressFinalize(this);
        }

        /// <summary>
        /// Matches on the extension alone and ignores case, so "scan.JPG" and "road.Crg" pass while
        /// "scan.tif" and a file with no extension do not.
        /// </summary>
        private static bool IsValidFileType(string path)
        {
            return path.EndsWith(".psi", StringComparison.OrdinalIgnoreCase) ||
            path.EndsWith(".jpg", StringComparison.OrdinalIgnoreCase) ||
            path.EndsWith(".jpeg", StringComparison.OrdinalIgnoreCase) ||
            path.EndsWith(".png", StringComparison.OrdinalIgnoreCase) ||
            path.EndsWith(".crg", StringComparison.OrdinalIgnoreCase);
        }

        /// <summary>
        /// Clearing first raises a Reset on the collection, then one Add for each match.
        /// EnumerateFiles without a search option lists only the top level of the directory.
        /// </summary>
        public void Refresh()
        {
            FilePaths.Clear();

            foreach (var file in Directory.EnumerateFiles(FullName))
            {
                if (IsValidFileType(file))
                {
                    FilePaths.Add(file);
                }
            }
        }

        /// <summary>
        /// Four cases: a listed file renamed to a supported name is replaced in place, keeping its
        /// position; a listed file renamed to an unsupported name is removed; an unlisted file
        /// renamed to a supported name is appended; anything else changes nothing.
        /// </summary>
        private void Rename(string oldName, string newName)
        {
            var index = FilePaths.IndexOf(oldName);

            if (index != -1)
            {
                if (IsValidFileType(newName))
                {
                    FilePaths[index] = newName;
                }
                else
                {
                    FilePaths.RemoveAt(index);
                }
            }
            else if (IsValidFileType(newName) && !FilePaths.Contains(newName))
            {
                FilePaths.Add(newName);
            }
        }
    }
}
