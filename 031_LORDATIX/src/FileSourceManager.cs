/*
 * Keeps a list of FileSource objects and lets derived managers decide how data is retrieved and
 * how readers are created, while this base class offers counts and index lists filtered by type
 * IDs. Derived classes add sources to mFileSources; callers see them through FileSources, a
 * read-only view that wraps the same collection, so additions show up there without copying.
 * Overloads that take an index look up FileSources and pass the source to the abstract overload.
 * Disposing the manager disposes each source, and RemoveFile disposes one source before dropping
 * it.
 */
using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.Threading;

namespace LORDATIX
{
    public abstract class FileSourceManager : IDisposable
    {
        public string MappingPath { get; set; } = string.Empty;

        /// <summary>
        /// Mutable backing store for FileSources; changes made here are seen at once through the
        /// read-only view.
        /// </summary>
        protected Collection<FileSource> mFileSources { get; }

        public ReadOnlyCollection<FileSource> FileSources { get; }

        protected FileSourceManager()
        {
            mFileSources = new Collection<FileSource>();
            FileSources = new ReadOnlyCollection<FileSource>(mFileSources);
        }

        public virtual void DetermineFileTypes()
        {
        }

        /// <summary>
        /// The base version adds the ID of every current source to aKeys, does not use aPrevious,
        /// and always returns false; IDs already in aKeys are added again.
        /// </summary>
        public virtual bool MergeKeys(FileSourceManager aPrevious, Collection<string> aKeys)
        {
            foreach (var x in FileSources)
            {
                aKeys.Add(x.ID);
            }

            return false;
        }

        /// <summary>
        /// When aFileRequested is false, this returns Success without reading aIndex, so an
        /// out-of-range index is only caught when a file is requested; the null description becomes
        /// an empty string in FileSourceResult.
        /// </summary>
        public FileSourceResult RetrieveData(int aIndex, bool aFileRequested, CancellationToken aCancelToken)
        {
            if (aFileRequested)
            {
                return RetrieveData(FileSources[aIndex], aFileRequested, aCancelToken);
            }

            return new FileSourceResult(eFileSourceResult.Success, null);
        }

        public abstract FileSourceResult RetrieveData(FileSource aSource, bool aFileRequested, CancellationToken aCancelToken);

        public FileSourceReader CreateReader(int aiIndex)
        {
            return CreateReader(FileSources[aiIndex]);
        }

        public abstract FileSourceReader CreateReader(FileSource aoSource);

        /// <summary>
        /// Returns zero-based positions in FileSources whose MajorTypeID matches; for major IDs [2,
        /// 5, 2] and aiTypeID 2 the result is [0, 2]. The positions go stale when RemoveFile shifts
        /// later entries down.
        /// </summary>
        public ReadOnlyCollection<int> FileTypeIndexes(int aiTypeID)
        {
            var lList = new List<int>(FileSources.Count);
            for (var liIndex = 0; liIndex < FileSources.Count; liIndex++)
            {
                if (FileSources[liIndex].MajorTypeID == aiTypeID)
                {
                    lList.Add(liIndex);
                }
            }

            return new ReadOnlyCollection<int>(lList);
        }

        /// <summary>
        /// Both the major and the minor ID must match for a position to be included.
        /// </summary>
        public ReadOnlyCollection<int> FileTypeIndexes(int aiMajorTypeID, int aiMinorTypeID)
        {
            var lList = new List<int>(FileSources.Count);
            for (var liIndex = 0; liIndex < FileSources.Count; liIndex++)
            {
                if (FileSources[liIndex].MajorTypeID == aiMajorTypeID && FileSources[liIndex].MinorTypeID == aiMinorTypeID)
                {
                    lList.Add(liIndex);
                }
            }

            return new ReadOnlyCollection<int>(lList);
        }

        /// <summary>
        /// Gives the same number as the Count of FileTypeIndexes with the same ID, without building
        /// a list.
        /// </summary>
        public int FileTypeCount(int aiTypeID)
        {
            int lCount = 0;
            for (var liIndex = 0; liIndex < FileSources.Count; liIndex++)
            {
                if (FileSources[liIndex].MajorTypeID == aiTypeID)
                {
                    lCount++;
                }
            }

            return lCount;
        }

        public int FileTypeCount(int aiTypeID, int aiMinorTypeID)
        {
            int lCount = 0;
            for (var liIndex = 0; liIndex < FileSources.Count; liIndex++)
            {
                if (FileSources[liIndex].MajorTypeID == aiTypeID && FileSources[liIndex].MinorTypeID == aiMinorTypeID)
                {
                    lCount++;
                }
            }

            return lCount;
        }

        #region IDisposable Support
        private bool disposedValue = false; // To detect redundant calls

        /// <summary>
        /// Sources are disposed but stay in the collection, so FileSources still lists them after
        /// disposal.
        /// </summary>
        protected virtual void Dispose(bool disposing)
        {
            if (!disposedValue)
            {
                if (disposing)
                {
                    foreach (FileSource lInfo in FileSources)
                    {
                        lInfo?.Dispose();
                    }
                }
            }

            disposedValue = true;
        }

        public void Dispose()
        {
            Dispose(true);
            GC.SuppressFinalize(this);
        }
        #endregion
        /// <summary>
        /// The ReadOnlyCollection indexer throws ArgumentOutOfRangeException for an index outside
        /// the collection.
        /// </summary>
        public void RemoveFile(int aIndex)
        {
            RemoveFile(FileSources[aIndex]);
        }

        /// <summary>
        /// A null source is ignored. A source that is not in the collection is still disposed, and
        /// Remove then returns false.
        /// </summary>
        public void RemoveFile(FileSource aInfo)
        {
            if (aInfo != null)
            {
                aInfo.Dispose();
                mFileSources.Remove(aInfo);
            }
        }
    }
}
