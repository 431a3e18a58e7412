/*
 * Holds a reply of caller-chosen length with the same header as the fixed-size packets: length,
 * RS-485 status, device status, then a trailing two-byte CRC. The constructor copies the input
 * without checking its length.
 */
using System;
using FenveDor;
using Analysis.Filter;
using UnitsLib;

namespace Packets.Command;

public class PacketVariable
{
    private byte[] _data = new byte[5];

    public PacketVariable()
    {
    }

    public PacketVariable(byte[] Data)
    {
        _data = new byte[Data.Length];
        Array.Copy(Data, _data, Data.Length);
    }

    public int Length => _data[0];

    public CommandStatus485 Status485 => (CommandStatus485)_data[1];

    public CommandStatusDevice StatusDevice => (CommandStatusDevice)_data[2];


    public byte[] Data
    {
        get
        {
            // The payload runs from byte 3 up to the CRC. An 8-byte packet yields 3 bytes, and the
            // default 5-byte buffer yields none.
            var buffer = new byte[_data.Length - 5];
            Array.Copy(_data, 3, buffer, 0, buffer.Length);
            return buffer;
        }
    }


    public bool IsValid
    {
        get
        {
            var crc = (ushort)(_data[_data.Length - 2] | (_data[_data.Length - 1] << 8));
            var ourcrc = CyclicRedundancyCheck.Calculate(_data, 0, _data.Length - 2);
            return ourcrc == crc;
        }
    }


    public bool NoErrors => Status485 == CommandStatus485.NoErrors;

    public bool CommErrors => Status485 != CommandStatus485.NoErrors;

    public bool HighResultionMode => (Status485 == CommandStatus485.HighResolutionDataMode) || (Status485 == CommandStatus485.HighResolutionDataWithAutoStart);

    public bool AutoStartPresent => Status485 == CommandStatus485.HighResolutionDataWithAutoStart;

    public bool BadLength => Status485 == CommandStatus485.BadLengthOnRead;

    public bool BadRs485CRC => Status485 == CommandStatus485.BadRs485Crc;

    /// <summary>
    /// Compares the whole device byte, so this is true only when it equals LaserAlarm exactly. Any
    /// other set bit makes it false.
    /// </summary>
    public bool LaserAlarm => (StatusDevice == CommandStatusDevice.LaserAlarm);

}
