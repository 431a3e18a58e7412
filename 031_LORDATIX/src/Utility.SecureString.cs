using System;
using System.Runtime.InteropServices;
using System.Security;

namespace LORDATIX;

public sealed partial class Utility
{
    /// <summary>
    /// Converts a SecureString into a string. This string will be stored in memory and should not be used for storing sensitive information.
    /// </summary>
    /// <param name="value">The value.</param>
    /// <returns>A <seealso cref="System.String"/> of SecureString, 16-bit Unicode characters that you want to convert.</returns>
    public static string SecureStringToString(SecureString value)
    {
        IntPtr valuePtr = IntPtr.Zero;

        // A null SecureString gives an empty string rather than an exception.
        if (value == null)
            return string.Empty;

        try
        {
            valuePtr = Marshal.SecureStringToGlobalAllocUnicode(value);

            return Marshal.PtrToStringUni(valuePtr);
        }
        finally
        {
            // Zeroes the unmanaged plaintext copy before freeing it, so only the returned managed
            // string holds the text.
            Marshal.ZeroFreeGlobalAllocUnicode(valuePtr);
        }
    }
}
