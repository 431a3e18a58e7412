using System;
using System.Runtime.InteropServices;

namespace LORDATIX
{
    /// <summary>
    /// Helpers for errors.
    /// </summary>
    public static class ErrorHelpers
    {
        /// <summary>
        /// Returns the message of an <see cref="Exception"/> based on the <see cref="Exception.HResult"/> value.
        /// </summary>
        public static string MessageFromHResult(int errorCode) => Marshal.GetExceptionForHR(errorCode).Message;

        /// <summary>
        /// Determines whether the exception or any of its inner exceptions is of the specified type.
        /// </summary>
        /// <param name="exception">The exception to examine.</param>
        /// <param name="type">The exception type to look for.</param>
        /// <returns>true if an exception of the specified type is found; otherwise false.</returns>
        public static bool ContainsExceptionType(Exception exception, Type type)
        {
            // Walks the InnerException chain. A null exception, or the end of the chain, gives
            // false.
            if (exception == null)
            {
                return false;
            }

            // Only an exact type match counts; a type derived from the one sought does not.
            if (exception.GetType() == type)
            {
                return true;
            }

            return ContainsExceptionType(exception.InnerException, type);
        }

        /// <summary>
        /// Walks the same chain as ContainsExceptionType. Returns true when this exception or any
        /// inner one carries the given HResult; null gives false.
        /// </summary>
        public static bool ContainsHResult(Exception exception, int hResult)
        {
            if (exception == null)
            {
                return false;
            }

            if (exception.HResult == hResult)
            {
                return true;
            }

            return ContainsHResult(exception.InnerException, hResult);
        }
    }
}
