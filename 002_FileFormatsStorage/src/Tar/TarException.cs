using System;
using System.Runtime.Serialization;

namespace FileFormatsStorage.Tar
{
    /// <summary>
    /// Raised when an archive cannot be read, such as a truncated header or entry.
    /// </summary>
    [Serializable]
    public class TarException : Exception
    {
        protected TarException(SerializationInfo information, StreamingContext context) : base(information, context) { }
        public TarException() : base() { }
        public TarException(String message) : base(message) { }
        public TarException(String message, Exception exception) : base(message, exception) { }
    }
}
