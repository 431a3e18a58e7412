/*
 * Decodes a seven-byte reply that adds a device status byte to the RS-485 status. Byte 0 is the
 * length, byte 1 the link status, byte 2 device flags tested bit by bit, bytes 3–4 the value and
 * bytes 5–6 a CRC stored low byte first. The numeric readers go through Data, which copies bytes
 * 3–4 on each call, and IsValid covers bytes 0–4.
 */
using System;
using UnitsLib;

namespace Packets.Command;

public class Packet2ByteStatus : IDisposable
{
    private byte[] _data = new byte[7];
    private bool _validLength;

    public Packet2ByteStatus()
    {
    }

    public Packet2ByteStatus(byte[] Data)
    {
        if (Data.Length == _data.Length)
        {
            _validLength = true;
            Array.Copy(Data, _data, Data.Length);
        }
    }

    /// <summary>
    /// After Dispose the buffer is null, so any later member that reads it throws
    /// NullReferenceException.
    /// </summary>
    public void Dispose()
    {
        _data = null;
    }

    public int Length => _data[0];

    public CommandStatus485 Status485 => (CommandStatus485)_data[1];

    public CommandStatusDevice StatusDevice => (CommandStatusDevice)_data[2];


    public byte[] Data
    {
        get
        {
            var buffer = new byte[_data.Length - 5];
            Array.Copy(_data, 3, buffer, 0, buffer.Length);
            return buffer;
        }
    }

    public ushort ToUInt16()
    {
        return (ushort)((Data.Length >= 2) ? (Data[0] << 8) | Data[1] : 0);
    }


    /// <summary>
    /// Reads the value high byte first, so raw 32768 gives 32768 / 1638.4 - 20 = 0 inches.
    /// </summary>
    public double LaserValueInch => ((double)((Data[0] << 8) | Data[1])) / 1638.4 - 20.0;

    public double LaserValueMillimeter => LaserValueInch * Conversions.INCHES_TO_MILLIMETERS;

    public double TemperatureValueF
    {
        get
        {
            if (Data.Length < 2) return 0;
            // This reader takes Data[0] as the low byte, unlike ToUInt16 and the laser readers. So
            // {0x2C, 0x01} gives 300 / 10 = 30.0.
            return ((Data[0] | (Data[1] << 8))/10D);
        }
            
    }

    public bool IsValid
    {
        get
        {
            var crc = (ushort)(_data[_data.Length - 2] | (_data[_data.Length - 1] << 8));
            var ourcrc = CyclicRedundancyCheck.Calculate(_data, 0, _data.Length - 2);
            // A stored CRC of zero is rejected outright, on top of the length check and the CRC
            // match.
            return _validLength && (crc!=0)&&(ourcrc == crc);
        }
    }


    public bool NoErrors => Status485 == CommandStatus485.NoErrors;

    public bool CommErrors => Status485 != CommandStatus485.NoErrors;

    public bool HighResultionMode => (Status485 == CommandStatus485.HighResolutionDataMode) || (Status485 == CommandStatus485.HighResolutionDataWithAutoStart);


    public bool BadLength => Status485 == CommandStatus485.BadLengthOnRead;

    public bool BadRs485CRC => Status485 == CommandStatus485.BadRs485Crc;

    public bool LaserAlarm => (StatusDevice & CommandStatusDevice.LaserAlarm) != 0;

    public bool SampleTriggerDetect => (StatusDevice & CommandStatusDevice.SampleTriggerDetect) != 0;

    public bool AutoTriggerDetect => (StatusDevice & CommandStatusDevice.AutoTriggerDetect) != 0;

    public bool AutoTriggerPresent => (StatusDevice & CommandStatusDevice.AutoTriggerPresent) != 0;

    public bool AccelerometerAlarm => (StatusDevice & CommandStatusDevice.AccelerometerAlarm) != 0;

    public bool TemperatureAlarm => (StatusDevice & CommandStatusDevice.TemperatureAlarm) != 0;
}
