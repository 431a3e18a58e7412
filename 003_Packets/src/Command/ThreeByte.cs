/*
 * Decodes a three-byte frame. The low nibble of byte 0 is a status code, its high nibble a
 * checksum, and bytes 1–2 a 16-bit value stored low byte first, read as a laser distance, a
 * temperature or a raw number. IsValid can return true only after the caller sets ValidSend.
 */
using System;
using UnitsLib;

namespace Packets.Command;

public class ThreeByte
{
    private readonly byte[] _rawData = new byte[3];
    private bool _validSend;

    public ThreeByte()
    {
        _validSend = false;
        _rawData = new byte[3];
    }

    public ThreeByte(byte[] Data)
    {
        // Any other length leaves the frame all zero.
        if (Data.Length == 3)
            Array.Copy(Data, _rawData, _rawData.Length);
    }


    public bool IsValid
    {
        get
        {
            // Sums the four nibbles of bytes 1–2 plus the status nibble and keeps the low four
            // bits. For bytes 0x12, 0x34 and status 0, 2+1+4+3 = 10, so byte 0 must be 0xA0.
            var mychecksum = (_rawData[1] & 0x0F) + ((_rawData[1] & 0xF0) >> 4) + (_rawData[2] & 0x0F) + ((_rawData[2] & 0xF0) >> 4) +
                             (_rawData[0] & 0x0F);
            var sentchecksum = _rawData[0] >> 4;

            return ((mychecksum & 0x0F) == sentchecksum) && _validSend;
        }
    }

    public bool ValidSend
    {
        get => _validSend;
        set => _validSend = value;
    }

    public byte[] Buffer => _rawData;

    public short SignedValue => (short)(_rawData[1] | (_rawData[2] << 8));

    public ushort UnsignedValue => (ushort)(_rawData[1] | (_rawData[2] << 8));

    public double LaserValueInch
    {
        get
        {
            if (HighResultionMode)
                return ((double)UnsignedValue) / 1638.4 - 20.0;
            // Outside the high-resolution codes, only the low 13 bits count, at 204.8 per inch. So
            // raw 0x1000 = 4096 reads 4096 / 204.8 - 20 = 0.
            return ((double)(UnsignedValue & 0x1FFF)) / 204.8 - 20.0;
        }
    }

    public double LaserValueMillimeter => LaserValueInch * Conversions.INCHES_TO_MILLIMETERS;

    public short TemperatureValue => (short)(_rawData[1] | (_rawData[2] << 8));


    /// <summary>
    /// Codes 0x0B and 0x0C are also successes. Codes 0x0D–0x0F count as neither NoErrors nor
    /// CommErrors.
    /// </summary>
    public bool NoErrors => (_rawData[0] & 0x0F) == 0x00 || (_rawData[0] & 0x0F) == 0x0B || (_rawData[0] & 0x0F) == 0x0C;

    public bool CommErrors
    {
        get
        {
            //11 And 12 Are Successful Transactions
            return (_rawData[0] & 0x0F) == 0x01 || (_rawData[0] & 0x0F) == 0x02 || (_rawData[0] & 0x0F) == 0x03 || (_rawData[0] & 0x0F) == 0x04 ||
                   (_rawData[0] & 0x0F) == 0x05 || (_rawData[0] & 0x0F) == 0x06 || (_rawData[0] & 0x0F) == 0x07 || (_rawData[0] & 0x0F) == 0x08 ||
                   (_rawData[0] & 0x0F) == 0x09 || (_rawData[0] & 0x0F) == 0x0A;
        }
    }

    public bool HighResultionMode => ((_rawData[0] & 0x0F) == 0x0B) || (AutoStartPresent);

    public bool AutoStartPresent => (_rawData[0] & 0x0F) == 0x0C;

    public bool BadLength => (_rawData[0] & 0x0F) == 0x0D;

    public bool BadRs485CRC => (_rawData[0] & 0x0F) == 0x0E;

    public bool LaserAlarm => (_rawData[0] & 0x0F) == 0x0F;
}
