/*
 * An exception that carries its own message and inner exception but reports the Source and stack
 * trace copied from a separate exception. The trace it shows is therefore that exception's, not
 * the place where this one is thrown. ToString prints only the message and that trace.
 */
using System;

namespace LORDATIX
{
    public class CleanedException
        : Exception
    {
        #region Properties (1)

        public override string StackTrace
        {
            get;
        }

        #endregion

        #region Constructors and Destructors (1)

        public CleanedException(Exception exception, string message, Exception innerException)
            : base(message, innerException)
        {
			Source = exception.Source;
            StackTrace = exception.StackTrace;
        }

        #endregion Constructors and Destructors

        #region Methods (1)

        // Public Methods (1) 

        public override string ToString()
        {
            return $"{Message}: \r\n{StackTrace}";
        }

        #endregion Methods
    }
}
