/*
 * Wraps a fixed six-byte reply. Byte 0 is the length, byte 1 the RS-485 status, bytes 2–3 the data
 * and bytes 4–5 a CRC stored low byte first. The status flags decode byte 1, Data and the 16-bit
 * readers use bytes 2–3, and IsValid checks the CRC over bytes 0–3.
 */
using System;

namespace Packets.Command;

public class Packet2Byte
{
    private readonly byte[] _data = new byte[6];
    private bool _validLength;

    public Packet2Byte()
    {
    }

    /// <summary>
    /// Input of any length other than six is ignored. The buffer then stays zeroed and _validLength
    /// stays false, so IsValid stays false.
    /// </summary>
    public Packet2Byte(byte[] Data)
    {
        if (_data.Length == Data.Length)
        {
            _validLength = true;
            Array.Copy(Data, _data, Data.Length);
        }
    }

    public int Length => _data[0];

    public CommandStatus485 Status485 => (CommandStatus485)_data[1];


    public byte[] Data
    {
        get
        {
            var buffer = new byte[_data.Length - 4];
            Array.Copy(_data, 2, buffer, 0, buffer.Length);
            return buffer;
        }
    }

    /// <summary>
    /// Reads the two data bytes high byte first, so data {0x01, 0x2C} gives 300. Each Data access
    /// builds a new copy.
    /// </summary>
    public ushort ToUInt16()
    {
        return (ushort)((Data.Length >= 2) ? (Data[0] << 8) | Data[1] : 0);
    }

    public short ToInt16()
    {
        return (short)((Data.Length >= 2) ? (Data[0] << 8) | Data[1] : 0);
    }

    public bool IsValid
    {
        get
        {
            // An unfilled buffer stores CRC 0, but Calculate returns 0xFFFF for all-zero input, so
            // a default instance is never valid.
            var crc = (ushort)(_data[_data.Length - 2] | (_data[_data.Length - 1] << 8));
            var ourcrc = CyclicRedundancyCheck.Calculate(_data, 0, _data.Length - 2);
            return (ourcrc == crc) && _validLength;
        }
    }


    public bool NoErrors => Status485 == CommandStatus485.NoErrors;

    public bool CommErrors => Status485 != CommandStatus485.NoErrors;

    public bool HighResultionMode => (Status485 == CommandStatus485.HighResolutionDataMode) || (Status485 == CommandStatus485.HighResolutionDataWithAutoStart);

    public bool AutoStartPresent => Status485 == CommandStatus485.HighResolutionDataWithAutoStart;


    public bool BadLength => Status485 == CommandStatus485.BadLengthOnRead;

    public bool BadRs485CRC => Status485 == CommandStatus485.BadRs485Crc;
}
