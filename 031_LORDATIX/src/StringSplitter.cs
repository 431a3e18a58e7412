using System;

namespace LORDATIX;

/// <summary>
/// Writes tokens into the caller's array, which is reused on every call, so earlier results are
/// overwritten. The array must have at least as many slots as there are tokens, or an
/// IndexOutOfRangeException is thrown.
/// </summary>
public sealed class StringSplitter
{
    readonly char SplitChar;
    readonly char TrimChar;
    readonly string[] Results;

    /// <summary>
    /// With this constructor TrimChar stays '\0', so SplitAndTrim trims only NUL characters.
    /// </summary>
    public StringSplitter(string[] asBuffer, char aSplitCharacter)
    {
        if (asBuffer == null || asBuffer.Length == 0)
        {
            throw new ArgumentNullException(nameof(asBuffer));
        }

        SplitChar = aSplitCharacter;
        Results = asBuffer;
    }

    public StringSplitter(string[] asBuffer, char aSplitCharacter, char aTrimCharacter)
    {
        if (asBuffer == null || asBuffer.Length == 0)
        {
            throw new ArgumentNullException(nameof(asBuffer));
        }

        SplitChar = aSplitCharacter;
        TrimChar = aTrimCharacter;
        Results = asBuffer;
    }

    /// <summary>
    /// Adjacent or trailing split characters give empty tokens: "a,,b," split on ',' gives "a", "",
    /// "b", "" and returns 4. An empty value gives one empty token.
    /// </summary>
    public int Split(string value)
    {
        int icount = 0;            // Token count.
        int istart = 0;            // Start of trimmed portion.

        for (int i = 0; i < value.Length; i++)
        {
            if (value[i] != SplitChar)
            {
                continue;      // Just loop through again.
            }

            Results[icount] = value.Substring(istart, i - istart);
            icount++;       // Increment token count.
            istart = i + 1;   // Record where this token ended plus one to skip over split character.
        }

        Results[icount] = value.Substring(istart);
        icount++;         // Increment token count.

        // Unused slots are blanked so stale tokens from an earlier call are not read back.
        for (int i = icount; i < Results.Length; i++)
        {
            Results[i] = "";
        }

        return icount;  // Return the number of tokens.
    }

    /// <summary>
    /// Removes at most one TrimChar from each side of a token, not a run of them. An empty value
    /// gives one empty token.
    /// </summary>
    public int SplitAndTrim(string value)
    {
        int icount = 0;            // Token count.
        int istart = 0;            // Start of trimmed portion.
        int i2 = 0;            // First tested character index.
        int ilength;            // Trimmed length.

        for (int i = 0; i < value.Length; i++)
        {
            if (value[i] != SplitChar)
            {
                continue;      // Just loop through again.
            }

            if (value[istart] == TrimChar)
            {
                istart++;   // Test for left hand spaces.
            }

            if (i != 0)
            {
                i2 = i - 1;    // Test for right hand space.
            }

            if (i2 >= istart && value[i2] == TrimChar)
            {
                ilength = i2 - istart;   // Right trim.
            }
            else
            {
                ilength = i - istart;  // No right trim.
            }

            Results[icount] = value.Substring(istart, ilength);
            icount++;       // Increment token count.
            istart = i + 1;   // Record where this token ended plus one to skip over split character.
        }

        if (istart < value.Length)
        {
            if (value[istart] == TrimChar)
            {
                istart++;   // Test for left hand spaces.
            }
        }

        if (istart < value.Length && value[value.Length - 1] == TrimChar)
        {
            ilength = (value.Length - istart) - 1;   // Right trim.
        }
        else
        {
            ilength = value.Length - istart;  // No right trim.
        }

        Results[icount] = value.Substring(istart, ilength);
        icount++;         // Increment token count.

        for (int i = icount; i < Results.Length; i++)
        {
            Results[i] = "";
        }

        return icount;  // Return the number of tokens.
    }
}
