using System;
using System.Collections.Generic;
using System.IO;

namespace LORDATIX
{
    /// <summary>
    /// Base for one file held by a FileSourceManager. Derived types decide how the bytes are opened
    /// and whether they are first extracted to TempFile, which Dispose deletes.
    /// </summary>
    public abstract class FileSource : IDisposable
    {
        private string mFullPath = string.Empty;

        /// <summary>
        /// If this file is a ZIP container, this is the original full path to it.
        /// </summary>
        public string OriginalPath { get; set; } = "";

        /// <summary>
        /// An ID/hash to use for tracking which files are open currently.
        /// </summary>
        public string ID { get; protected set; } = "";

        /// <summary>
        /// Name of the file on this system, without the full path.
        /// </summary>
        public string FileName { get; private set; } = string.Empty;

        /// <summary>
        /// Full path of the file in the system: if it belongs to a container and 
        /// needs to be extracted, this is the full path to that container.
        /// </summary>
        public string FullPath
        {
            get => mFullPath;

            // Setting FullPath also refreshes FileName. It fills FriendlyName only while that is
            // still empty, so a friendly name set earlier is kept.
            protected set
            {
                mFullPath = value;

                FileName = Path.GetFileName(FullPath);

                if (string.IsNullOrEmpty(FriendlyName))
                {
                    FriendlyName = FileName;
                }
            }
        }

        /// <summary>
        /// Name of the file for display.
        /// </summary>
        public string FriendlyName { get; protected set; } = string.Empty;

        /// <summary>
        /// True if the contents are accessed directly, false if the bytes are extracted first.
        /// </summary>
        public bool IsDirect { get; protected set; }

        /// <summary>
        /// Possible paths of this resource, throughout its sequence of manipulations.
        /// </summary>
        public List<string> Paths { get; } = new List<string>();

        /// <summary>
        /// Length of the uncompressed extracted source in bytes.
        /// </summary>
        public Int64 UncompressedLength { get; protected set; }

        /// <summary>
        /// Plain integers set from outside; FileSourceManager filters and counts sources by them.
        /// </summary>
        public int MajorTypeID
        {
            get; set;
        }

        public int MinorTypeID
        {
            get; set;
        }

        public bool IsCompressed { get; protected set; } = false;

        protected string TempFile { get; set; } = "";
        /// <summary>
        /// The file to read from: TempFile once an extraction has set it, otherwise FullPath.
        /// </summary>
        public string WorkingFile
        {
            get
            {
                if (string.IsNullOrEmpty(TempFile))
                {
                    return FullPath;
                }

                return TempFile;
            }
        }

        /// <summary>
        /// The index and path overloads pick an entry inside a container; a single-file source may
        /// ignore them, as FileSourceUncompressed does.
        /// </summary>
        public abstract Stream OpenStream();
        public abstract Stream OpenStream(int aiIndex);
        public abstract Stream OpenStream(string asPath);

        public abstract bool RetrieveFile();
        public abstract bool RetrieveFile(int aiIndex);
        public abstract bool RetrieveFile(string asPath);

        public abstract void Update();

        #region IDisposable Support
        private bool disposedValue;

        /// <summary>
        /// The disposedValue flag makes repeated Dispose calls do nothing. TempFile is deleted only
        /// on the disposing path.
        /// </summary>
        protected virtual void Dispose(bool disposing)
        {
            if (!disposedValue)
            {
                if (disposing)
                {
                    Utility.DeleteFile(TempFile);
                }
            }
            disposedValue = true;
        }

        // This code added to correctly implement the disposable pattern.
        public void Dispose()
        {
            Dispose(true);
            GC.SuppressFinalize(this);
        }
        #endregion
    }
}
