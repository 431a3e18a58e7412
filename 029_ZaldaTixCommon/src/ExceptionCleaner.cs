using System;
using System.Reflection;
using LORDATIX;

namespace ZaldaTix.Common;

/// <summary>
/// Rewrites the messages of IOException and UnauthorizedAccessException as the type name plus text
/// derived from the HResult. The whole chain of inner exceptions is handled the same way.
/// </summary>
public static class ExceptionCleaner
{
    /// <summary>
    /// HResult for a full disk. Exceptions carrying it are dropped rather than cleaned.
    /// </summary>
    private const int HResultDiskFull  = unchecked((int)0x80070070);

    /// <summary>
    /// Determines whether a given <see cref="Exception"/> can be wrapped with more
    /// specific information about what was being done at the time it was thrown.
    /// </summary>
    ///
    /// <returns>
    /// <see langword="true"/> if the specified exception can be wrapped
    /// with more specific information; otherwise <see langword="false"/>.
    /// </returns>
    private static bool CanClean(Exception exception)
    {
        if (exception is null)
        {
            return false;
        }
        return exception is System.IO.IOException || exception is UnauthorizedAccessException;
    }

    private static bool IsDiskFullIOException(Exception exception) => exception is System.IO.IOException && exception.HResult == HResultDiskFull;

    /// <summary>
    /// Wraps the specified <see cref="Exception"/> with a new <see cref="Exception"/>
    /// containing more specific information about what was being done at the time it
    /// was thrown.
    /// </summary>
    /// <param name="exception">
    /// The <see cref="Exception"/> to be wrapped with more specific information.
    /// </param>
    /// <returns>
    /// The cleaned exception, or <see langword="null"/> if <paramref name="exception"/>
    /// is <see langword="null"/> or reports a full disk.
    /// </returns>
    public static Exception? Clean(Exception? exception)
    {
		if (exception == null)
		{
			return null;
		}
        // Callers get null for a full disk, so they must handle a null result even when the input
        // is not null.
        if (IsDiskFullIOException(exception))
        {
            return null;
        }

        Exception cleanedException;

		// Inner exceptions are cleaned first, depth-first. This rewrites their messages in place
		// and lets this level see whether one became a CleanedException.
		var	innerException = Clean(exception.InnerException);
		if (CanClean(exception))
		{
			var	message = CreateMessage(exception);

			if (SetMessage(exception, message))
			{
				// For convenience, is returned the modified exception.

				cleanedException = exception;
			}
			else
			{
				// Couldn't modify existing exception's message so
				// create a new exception with the updated message.

				cleanedException = new LORDATIX.CleanedException(
					exception, message, innerException);
			}
		}
		else if (innerException is LORDATIX.CleanedException)
		{
			// Create a new exception with a message indicating that this
			// exception is the result of the inner (cleaned) exception.

			cleanedException = new LORDATIX.CleanedException(
				exception, CreateMessage(exception), innerException);
		}
        else
        {
			// Otherwise there should be no change.

			cleanedException = exception;
		}

		return cleanedException;
    }

    /// <summary>
    /// The original message is not kept. Example: an IOException gives "System.IO.IOException: "
    /// followed by the text for its HResult.
    /// </summary>
    private static string CreateMessage(Exception exception)
    {
        return exception.GetType().FullName + ": " + ErrorHelpers.MessageFromHResult(exception.HResult);
    }

    /// <summary>
    /// Overwrites the message in place through reflection. It returns false instead of throwing, so
    /// Clean can fall back to wrapping.
    /// </summary>
    private static bool SetMessage(Exception exception, string message)
    {
        if (exception == null)
        {
            return false;
        }

        var	type = typeof(Exception);

        try
        {
            // The message is kept in the private "_message" field. Don't count
            // on it to always be there though.

            var fieldInfo = type.GetField("_message", BindingFlags.Instance | BindingFlags.NonPublic);
            if (fieldInfo == null)
            {
                return false;
            }

            fieldInfo.SetValue(exception, message);

            return true;
        }
        catch
        {
            // Just in case.

            return false;
        }
    }
}
