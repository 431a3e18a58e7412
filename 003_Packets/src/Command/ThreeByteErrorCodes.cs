namespace Packets.Command
{
    /// <summary>
    /// Values are implicit and run on from 1. Inserting or reordering a member shifts every later
    /// code. LaserAlarm is 15, and codes 0 to 14 match CommandStatus485.
    /// </summary>
    public enum ThreeByteErrorCodes
    {	
        NoErrors = 0,
        TimeoutForLengthChar = 1,	/* Device may be disconnected	or offline */
        TimeoutForDataChar1,		/* Character # received from device */
        TimeoutForDataChar2,
        TimeoutForDataChar3,
        TimeoutForDataChar4,
        TimeoutForDataChar5,
        TimeoutForDataChar6,
        TimeoutForDataChar7,
        TimeoutForDataChar8,
        TimeoutForDataChar9,

        HighResolutionData,		 /* Used in diagnostics mode to report if the Display is in Extended Data Mode. */
        AutoStartPresent,		 /* Used in diagnostics mode to report if the Display is in Extended Data Mode and if Auto Print is on. */
        BadLengthOnRead,
        BadRS485CRC,		/* Used for the device to report a bad CheckSum from a host request. This will also fill the host specific CheckSum bytes with the calculated */
        LaserAlarm,
    }
}
