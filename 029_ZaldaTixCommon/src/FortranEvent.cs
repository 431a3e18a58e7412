/*
 * Event record with a sequential ANSI layout whose two strings are fixed 256-character buffers,
 * plus a number and an event type. ToActivityEvent turns it into an ActivityEvent named "Fortran
 * Event" that carries these fields as tags, with the strings trimmed.
 */
using System.Diagnostics;
using System.Runtime.InteropServices;
using LORDATIX;

namespace ZaldaTix.Common;

/// <summary>Represents a Fortran event.</summary>
[StructLayout(LayoutKind.Sequential, CharSet = CharSet.Ansi)]
public struct FortranEvent
{
    #region Fields (4)

    [MarshalAs(UnmanagedType.ByValTStr, SizeConst = 256)]
    public string Description;

    [MarshalAs(UnmanagedType.ByValTStr, SizeConst = 256)]
    public string Source;
    public int Number;
    public EventLogger.eEventType Type;

    #endregion Fields
    public ActivityEvent ToActivityEvent()
    {
        ActivityTagsCollection tags = new();
        tags.Add("number", Number);
        tags.Add("description", Description?.Trim());
        tags.Add("source", Source?.Trim());
        tags.Add("type", Type);
        return new ActivityEvent("Fortran Event", tags: tags);
    }
}
