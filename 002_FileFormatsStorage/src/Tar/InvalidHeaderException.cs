/*
 * A TarException subtype that adds no behaviour, so callers can catch this case on its own; the
 * protected constructor supports serialization of the [Serializable] type.
 */
using System;
using System.Runtime.Serialization;

namespace FileFormatsStorage.Tar
{
    [Serializable]
    class InvalidHeaderException : TarException
    {
        protected InvalidHeaderException(SerializationInfo information, StreamingContext context) : base(information, context) { }
        internal InvalidHeaderException() : base() { }
        internal InvalidHeaderException(String message) : base(message) { }
        internal InvalidHeaderException(String message, Exception exception) : base(message, exception) { }
    }
}
