/*
 * Treats a plain file on disk as a FileSource: its path is FullPath, its bare file name is the
 * only entry in Paths, and its size is stored as UncompressedLength.
 */
using System;
using System.Globalization;
using System.IO;


namespace LORDATIX
{
    public sealed class FileSourceUncompressed : FileSource
    {
        /// <summary>
        /// The default ID is a new GUID written as 32 hex digits without hyphens.
        /// </summary>
        public FileSourceUncompressed(string asFile, bool abIsDirect) : this(asFile, abIsDirect, Guid.NewGuid().ToString("N", CultureInfo.InvariantCulture))
        {
        }

        public FileSourceUncompressed(string asFile, bool abIsDirect, string asID)
        {
            FullPath = asFile;
            ID = asID;
            IsDirect = abIsDirect;
            Paths.Add(Path.GetFileName(asFile));

            Update();
        }

        public override void Update()
        {
            // When the file is missing, UncompressedLength keeps its previous value.
            if (File.Exists(FullPath))
            {
                UncompressedLength = Utility.GetFileSize(FullPath);
            }
        }

        public override Stream OpenStream()
        {
            return new FileStream(FullPath, FileMode.Open, FileAccess.Read, FileShare.Read, 32768, FileOptions.SequentialScan);
        }

        /// <summary>
        /// The index and path overloads ignore their argument and open the same file read-only with
        /// a 32 KB buffer.
        /// </summary>
        public override Stream OpenStream(int aiIndex)
        {
            return OpenStream();
        }

        public override Stream OpenStream(string asPath)
        {
            return OpenStream();
        }

        /// <summary>
        /// Returns true only when the file exists and its size still equals the length recorded by
        /// the last Update, so a file that has grown or shrunk since then gives false.
        /// </summary>
        public override bool RetrieveFile()
        {
            return File.Exists(FullPath) && (Utility.GetFileSize(FullPath) == UncompressedLength);
        }

        public override bool RetrieveFile(int aiIndex)
        {
            return RetrieveFile();
        }

        public override bool RetrieveFile(string asPath)
        {
            return RetrieveFile();
        }
    }
}
