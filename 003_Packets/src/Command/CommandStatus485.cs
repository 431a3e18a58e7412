namespace Packets.Command
{
    /// <summary>
    /// Codes 0x02 to 0x0A are consecutive, so the character number is the code minus one. For
    /// example, 0x05 means a timeout waiting for character 4. Values 0 to 0x0E match
    /// ThreeByteErrorCodes.
    /// </summary>
    public enum CommandStatus485 : byte
    {
        NoErrors = 0,
        TimeoutWaitingForLength = 0x01,             /* Device may be disconnected or offline */
        TimeoutWaitingForCharacter1 = 0x02,         /* Character # received from device */
        TimeoutWaitingForCharacter2 = 0x03,
        TimeoutWaitingForCharacter3 = 0x04,
        TimeoutWaitingForCharacter4 = 0x05,
        TimeoutWaitingForCharacter5 = 0x06,
        TimeoutWaitingForCharacter6 = 0x07,
        TimeoutWaitingForCharacter7 = 0x08,
        TimeoutWaitingForCharacter8 = 0x09,
        TimeoutWaitingForCharacter9 = 0x0A,
        HighResolutionDataMode = 0x0B,              /* Used in diagnostics mode to report if the display is in Extended Data Mode. */
        HighResolutionDataWithAutoStart = 0x0C,     /* Used in diagnostics mode to report if the display is in Extended Data Mode and if Auto Print is on. */
        BadLengthOnRead = 0x0D,
        BadRs485Crc = 0x0E,        /* Used for the device to report a bad CheckSum from a host request. This will also fill the host specific CheckSum bytes with the calculated */
    }
}
