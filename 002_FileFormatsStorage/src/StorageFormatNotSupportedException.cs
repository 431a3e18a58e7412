/*
 * Exception whose message names an unsupported ARD storage format; StoredData.TryRead maps it to
 * READ_RESULT.NotSupported.
 */
using FileFormatsStorage.ARD;
using System;

namespace FileFormatsStorage
{
    public class StorageFormatNotSupportedException : Exception
    {
        public StorageFormatNotSupportedException() { }
        public StorageFormatNotSupportedException(ARD.Header.PofileStorageFormat psf) : base(String.Format("{0} is not a supported file storage format. It may be newer than this library.", psf)) { }
    }
}
