/*
 * Gathers static helpers for files, paths and text. They read a file or stream and split it on
 * whichever line break it uses, pick temporary file names, delete files or folders while reporting
 * success, and shorten or expand paths through Windows API calls. The class holds no state, and
 * its private constructor prevents instances.
 */
using System;
using System.Collections.Generic;
using System.Globalization;
using System.IO;
using System.Runtime.InteropServices;
using System.Security;

namespace LORDATIX;

[SuppressUnmanagedCodeSecurity]
public sealed partial class Utility
{
    /// <summary>
    /// Flag values for SHAddToRecentDocs that tell it how to read its second argument. The value 3
    /// means a wide-character path, which matches the LPWStr marshaling below.
    /// </summary>
    private enum eRecentDocsFlag
    {
        SHARD_PIDL = 0x000000001,
        SHARD_PATHA = 0x000000002,
        SHARD_PATHW = 0x000000003
    }

    // ReSharper disable once IdentifierTypo
    [DllImport("shlwapi.dll", CharSet = CharSet.Unicode, SetLastError = true)]
#pragma warning disable CA1060 // Move pinvokes to native methods class
    private static extern int PathCompactPathEx(string pszOut, string pszSrc, int cchMax, int dwFlags);
#pragma warning restore CA1060 // Move pinvokes to native methods class

    // ReSharper disable once IdentifierTypo
    [DllImport("kernel32.dll", CharSet = CharSet.Unicode, SetLastError = true)]
#pragma warning disable CA1060 // Move pinvokes to native methods class
    private static extern int GetLongPathName(string lpszShortPath,
											  string lpszLongPath,
											  int cchBuffer);
#pragma warning restore CA1060 // Move pinvokes to native methods class

    [DllImport("Shell32.dll")]
#pragma warning disable CA1060 // Move pinvokes to native methods class
    private static extern void SHAddToRecentDocs(eRecentDocsFlag aiFlags,
												 [MarshalAs(UnmanagedType.LPWStr)] string file);
#pragma warning restore CA1060 // Move pinvokes to native methods class

    private Utility()
    {
    }

    /// <summary>
    /// Any exception, such as Shell32 being unavailable, is discarded, so a failure has no effect
    /// on the caller.
    /// </summary>
    public static void AddToRecentDocs(string file)
    {
        try
        {
            SHAddToRecentDocs(eRecentDocsFlag.SHARD_PATHW, file);
        }
        catch
        {
        }
    }

    public static bool OpenTextFile(Stream aoStream,
                                    ref string asText)
    {
        // Disposing the StreamReader also closes aoStream, so the caller cannot read from it
        // afterwards. The method either returns true or throws.
        using (var loReader = new StreamReader(aoStream))
        {
            asText = loReader.ReadToEnd();
            return true;
        }
    }

    public static bool OpenTextFile(string asFile,
                                    ref string[] asLines,
                                    bool abRemoveEndBlanksLines)
    {
        // A null or empty path returns false. Other read errors, such as a missing file, throw
        // from File.ReadAllText.
        if (string.IsNullOrEmpty(asFile))
        {
            return false;
        }

        string result = File.ReadAllText(asFile);

        if (abRemoveEndBlanksLines)
        {
            // Trims any run of trailing CR and LF. For example, "a\r\nb\r\n\r\n" becomes "a\r\nb"
            // and splits into ["a", "b"]; without trimming it gives ["a", "b", "", ""].
            result = result.TrimEnd(new[] { '\n', '\r' });
        }

        // One separator is chosen in the order CRLF, LFCR, LF, CR and used for the whole text, so
        // "a\r\nb\nc" splits into ["a", "b\nc"]. None of these contain regex metacharacters, so
        // Regex.Split treats them literally.
        string lsToken = string.Empty;
        if (result.IndexOf("\r\n", StringComparison.Ordinal) != -1)
        {
            lsToken = "\r\n";
        }
        else if (result.IndexOf("\n\r", StringComparison.Ordinal) != -1)
        {
            lsToken = "\n\r";
        }
        else if (result.IndexOf('\n') != -1)
        {
            lsToken = "\n";
        }
        else if (result.IndexOf('\r') != -1)
        {
            lsToken = "\r";
        }

        // When no line break is found, asLines is not assigned and keeps the caller's array, yet
        // the method still returns true.
        if (lsToken.Length > 0)
        {
            asLines = System.Text.RegularExpressions.Regex.Split(result, lsToken);
        }

        return true;
    }

    public static bool OpenTextFile(Stream aoStream,
                                    ref string[] asLines,
                                    bool abRemoveEndBlanksLines)
    {
        string lsText = string.Empty;
        // An empty stream returns false and leaves asLines untouched; otherwise this overload
        // splits the same way as the file overload.
        if (OpenTextFile(aoStream, ref lsText) && (lsText.Length > 0))
        {
            if (abRemoveEndBlanksLines)
            {
                lsText = lsText.TrimEnd(new[] { '\n', '\r' });
            }

            string lsToken = string.Empty;
            if (lsText.IndexOf("\r\n", StringComparison.Ordinal) != -1)
            {
                lsToken = "\r\n";
            }
            else if (lsText.IndexOf("\n\r", StringComparison.Ordinal) != -1)
            {
                lsToken = "\n\r";
            }
            else if (lsText.IndexOf('\n') != -1)
            {
                lsToken = "\n";
            }
            else if (lsText.IndexOf('\r') != -1)
            {
                lsToken = "\r";
            }

            if (lsToken.Length > 0)
            {
                asLines = System.Text.RegularExpressions.Regex.Split(lsText, lsToken);
            }

            return true;
        }

        return false;
    }

    public static string CreateGuidString(string asFormat,
                                          bool abUpperCase)
    {
        // asFormat is a Guid format specifier such as N, D, B, P or X; for example, N gives 32 hex
        // digits with no hyphens. Other text throws FormatException.
        string lsGuid = Guid.NewGuid().ToString(asFormat);

        if (abUpperCase)
        {
            lsGuid = lsGuid.ToUpperInvariant();
        }

        return lsGuid;
    }

    public static string CleanFileName(string asFileName,
                                       char asReplacementCharacter)
    {
        // The invalid set comes from the running platform. Rejecting an invalid replacement
        // character first means the result holds none of them, so "a/b" with '_' gives "a_b".
        var invalid_file_name_chars = Path.GetInvalidFileNameChars();

        foreach (char lc in invalid_file_name_chars)
        {
            if (lc == asReplacementCharacter)
            {
                throw new ArgumentException("Replacement character is invalid.");
            }
        }

        string lsReturn = asFileName;
        foreach (char lc in invalid_file_name_chars)
        {
            lsReturn = lsReturn.Replace(lc, asReplacementCharacter);
        }

        return lsReturn;
    }

    public static void DisposeClear(IList<IDisposable> aoList)
    {
        // Null entries are skipped. If a Dispose throws, the exception escapes before Clear and
        // the list keeps its items.
        foreach (IDisposable loItem in aoList)
        {
            loItem?.Dispose();
        }

        aoList.Clear();
    }

    public static string GetCompactedPath(string asPath,
                                          int aiMaxChars)
    {
        // The API writes the compacted path and a terminating null into this space-filled string,
        // which has one extra slot for the null. The text before the first '\0' is then kept.
        string lsNewPath = new string(' ', asPath.Length + 1);
        var npath = PathCompactPathEx(lsNewPath, asPath, aiMaxChars, 0);

        // A zero return means the call failed, and the original path comes back unchanged.
        // Trimming with an empty array strips white space.
        return npath == 0 ? asPath : lsNewPath.Split('\0')[0].Trim("".ToCharArray());
    }

    public static long GetFileSize(string aFile)
    {
        try
        {
            // Returns 0 for a missing or unreadable file as well as an empty one, since every
            // exception is swallowed.
            return new FileInfo(aFile).Length;
        }
        catch
        {
            return 0;
        }
    }

    public static string GetLongPath(string asPath)
    {
        int iOffset = 0;

        string lsOldPath = asPath;

        // Unless the path already starts with two backslashes, the \\?\ prefix is added and
        // iOffset strips it from the result. For example, \\?\C:\PROGRA~1 comes back as the long
        // form without the prefix.
        if (!asPath.StartsWith("\\\\", StringComparison.Ordinal))
        {
            lsOldPath = @"\\?\" + lsOldPath;
            iOffset = 4;
        }

        // 32767 characters is the longest path the extended form allows. A zero return means
        // failure and yields an empty string.
        string lsNewPath = new string(' ', 32767);
        int ipathlength = GetLongPathName(lsOldPath, lsNewPath, 32767);

        if (ipathlength == 0)
        {
            return "";
        }

        // A return above the buffer size is the length the API needs, so it is called again with
        // that count.
        if (ipathlength > 32767)
        {
            lsNewPath = new string(' ', 32767);
            ipathlength = GetLongPathName(lsOldPath, lsNewPath, ipathlength);
            return lsNewPath.Substring(iOffset, ipathlength - iOffset);
        }

        return lsNewPath.Substring(iOffset, ipathlength - iOffset);
    }

    public 
	static string GetTempFileName(string asPath)
    {
        string lsReturn = "";
        // Without a folder, Path.GetTempFileName picks a name in the system temp folder. With a
        // folder, up to 100 random names are tried and the first that does not exist is taken; if
        // all exist, the result is empty.
        if (String.IsNullOrEmpty(asPath))
        {
            lsReturn = Path.GetTempFileName();
        }
        else
        {
            // picks temporary file that doesn't exist
            const int ciMax = 100;
            for (int liIndex = 1; liIndex <= ciMax; liIndex++)
            {
                lsReturn = Path.Combine(asPath, Path.GetRandomFileName());
                if (!File.Exists(lsReturn))
                {
                    break;
                }

                lsReturn = ""; // reset to blank in case a possibility exists
                // to exit this loop and return a value that
                // exists
            }
        }

        // Creating an empty file reserves the chosen name. The file made by Path.GetTempFileName
        // already exists and is simply recreated at zero length.
        if (lsReturn.Length != 0)
        {
            using (FileStream loStream = File.Create(lsReturn)) {  }
        }

        return lsReturn;
    }

    public static string GetTempFileName(string asPath, string asPrefix, string asExtension)
    {
        string tempPath;
	    // An empty folder means the system temp folder, while a null one throws
	    // NullReferenceException here.
	    if (asPath.Length == 0)
	    {
		    tempPath = Path.GetTempPath();
	    }
        else
        {
            tempPath = asPath;
        }

        {
            const int ciMax = 1000;
            for (var liIndex = 1; liIndex <= ciMax; liIndex++)
            {
                // Candidate names are numbered 0001 to 1000, so prefix log and extension txt give
                // log0001.txt, then log0002.txt. The first missing name is returned without
                // creating the file, and an empty string means all 1000 names exist.
                var tempName = Path.Combine(tempPath, asPrefix + liIndex.ToString("0000", CultureInfo.InvariantCulture) + "." + asExtension);
                if (!File.Exists(tempName))
                {
                    return tempName;
                }
            }
        }

        return "";
    }


    public static string StringRight(string asValue,
                                     int aiLength)
    {
        // Takes the last aiLength characters, so ("abcdef", 2) gives "ef". A length greater than
        // the string's, or below zero, throws ArgumentOutOfRangeException.
        return asValue.Substring(asValue.Length - aiLength, aiLength);
    }

    public static string StringTrimEnd(string asText,
                                       int aiCount)
    {
        // Drops the last aiCount characters, so ("abcdef", 2) gives "abcd".
        return asText.Substring(0, asText.Length - aiCount);
    }

    public static void StreamCopy(Stream aoSource, Stream aoTarget, int aiLength)
    {
        int iBytesRead, iBytesDesired;
        byte[] buffer = new byte[4096];
        int liLength = aiLength;

        // Copies at most aiLength bytes in chunks of up to 4096, so 10000 bytes go as 4096, 4096
        // and 1808. Read may return fewer bytes than asked, so the remaining count drops by the
        // amount actually read. A zero or negative length copies nothing.
        while (liLength > 0)
        {
            if (liLength < 4096)
            {
                iBytesDesired = liLength;
            }
            else
            {
                iBytesDesired = 4096;
            }

            iBytesRead = aoSource.Read(buffer, 0, iBytesDesired);
            // Reaching the end of the source early stops the copy without an error.
            if (iBytesRead == 0)
            {
                break;
            }

            aoTarget.Write(buffer, 0, iBytesRead);

            liLength -= iBytesRead;
        }
    }

    public static bool DeleteFile(string path)
    {
        // A file that is already gone counts as success. A delete that throws, for example on a
        // locked file, returns false.
        bool success = false;

        if (File.Exists(path))
        {
            try
            {
                File.Delete(path);
                success = true;
            }
            catch
            {
            }
        }
        else
        {
            success = true;
        }

        return success;
    }

    public static bool DeleteDirectory(string path)
    {
        bool success = false;

        if (Directory.Exists(path))
        {
            try
            {
                // Deletes recursively, so the folder's contents go too; success follows the same
                // rules as DeleteFile.
                Directory.Delete(path, true);
                success = true;
            }
            catch
            {
            }
        }
        else
        {
            success = true;
        }

        return success;
    }

    public static NumberFormatInfo CreateNumberFormatInfo(int aiPrecision)
    {
        // A new CultureInfo built from the current culture's name has a writable NumberFormat, so
        // setting the digits leaves CurrentCulture unchanged. NumberDecimalDigits must be 0 to 99,
        // otherwise it throws. With 3 under en-US, 1234.5 formatted as N gives 1,234.500.
        var loCI = new CultureInfo(CultureInfo.CurrentCulture.Name);
        var loNF = loCI.NumberFormat;
        loNF.NumberDecimalDigits = aiPrecision;

        return loNF;
    }
}
