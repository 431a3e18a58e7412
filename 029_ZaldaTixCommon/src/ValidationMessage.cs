/*
 * Holds one validation result, fixed at construction: where it came from, its text, and its
 * event-log type.
 */
using LORDATIX;

namespace ZaldaTix.Common;
public sealed class ValidationMessage
{
    public string Source { get; }

    public string Message { get; }

    public EventLogger.eEventType MessageType { get; }

    public ValidationMessage( string asSource, string asMessage, EventLogger.eEventType aiType )
    {
        this.Source = asSource;
        this.Message = asMessage;
        this.MessageType = aiType;
    }
}
