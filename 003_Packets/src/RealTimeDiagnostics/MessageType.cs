namespace Packets.RealTimeDiagnostics
{
    /// <summary>
    /// Categories of real-time diagnostic messages; Unknown is 0, the default value.
    /// </summary>
    public enum MessageType
    {
        Unknown,
        Diagnostic,
        Error,
        GPS
    }
}
