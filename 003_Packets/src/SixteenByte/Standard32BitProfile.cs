/*
 * Decodes a 16-byte profile packet, all fields low byte first. Byte 0 gives the packet type and
 * byte 1 the events. Bytes 2–5 and 6–9 hold the laser A and B readings, followed by the trigger
 * sequence, the data sequence and the CRC. The type decides both how each laser field is scaled
 * and which profile channels Samples reports them under.
 */
using System;
using System.Collections.Generic;
using FenveDor;

namespace Packets.SixteenByte;

public class Standard32BitProfile
{
    private readonly byte[] _data = new byte[16];

    public Standard32BitProfile(PacketNumberType type, byte[] data)
    {
        // Data of any other length leaves all sixteen bytes zero.
        if (data.Length == _data.Length) data.CopyTo(_data, 0);
    }

    public PacketNumberType Type => (PacketNumberType)_data[0];

    public Events Events => new Events(_data[1]);

    public double LaserAProfile
    {
        get
        {
            // The 32-bit types read a signed value at 2000 per unit, so 2000 gives 1.0. The others
            // read only bytes 2–3 unsigned, where 32768 gives 0.0.
            if ((Type == PacketNumberType.Standard32Bit_Profile_1_2) || (Type == PacketNumberType.Standard32Bit_Profile_3_4) || (Type == PacketNumberType.Standard32Bit_Profile_ODS2_16Bit) ||
                (Type == PacketNumberType.Standard32Bit_Profile_ODS4_16Bit))
                return BitConverter.ToInt32(_data, 2) / 2000.0;

            return (_data[2] | (_data[3] << 8)) / 1638.4 - 20.0;
        }
    }

    public double LaserBProfile
    {
        get
        {
            // This 32-bit set differs from laser A's: ODS1 and ODS3 read B as 32 bits, while ODS2
            // and ODS4 read A that way.
            if ((Type == PacketNumberType.Standard32Bit_Profile_1_2) || (Type == PacketNumberType.Standard32Bit_Profile_3_4) || (Type == PacketNumberType.Standard32Bit_Profile_ODS1_16Bit) ||
                (Type == PacketNumberType.Standard32Bit_Profile_ODS3_16Bit))
                return BitConverter.ToInt32(_data, 6) / 2000.0;

            return (_data[6] | (_data[7] << 8)) / 1638.4 - 20.0;
        }
    }

    public ushort TriggerSequence => (ushort)(_data[10] | (_data[11] << 8));


    public ushort DataSequence => (ushort)(_data[12] | (_data[13] << 8));

    public ushort Crc16 => (ushort)(_data[14] | (_data[15] << 8));

    public List<Sample> Samples
    {
        get
        {
            var result = new List<Sample>();

            // Unlisted types give an empty list. A zero trigger sequence is left out.
            switch (Type)
            {
                case PacketNumberType.Standard32Bit_Profile_1_2:
                case PacketNumberType.Standard32Bit_Profile_ODS1_16Bit:
                case PacketNumberType.Standard32Bit_Profile_ODS2_16Bit:
                    result.Add(new Sample(DefaultSamples.Profile_1.Profile, LaserAProfile));
                    result.Add(new Sample(DefaultSamples.Profile_2.Profile, LaserBProfile));
                    if (TriggerSequence != 0) result.Add(new Sample(DefaultSamples.System.TriggerSequence, TriggerSequence));
                    break;
                case PacketNumberType.Standard32Bit_Profile_3_4:
                case PacketNumberType.Standard32Bit_Profile_ODS3_16Bit:
                case PacketNumberType.Standard32Bit_Profile_ODS4_16Bit:
                    result.Add(new Sample(DefaultSamples.Profile_3.Profile, LaserAProfile));
                    result.Add(new Sample(DefaultSamples.Profile_4.Profile, LaserBProfile));
                    if (TriggerSequence != 0) result.Add(new Sample(DefaultSamples.System.TriggerSequence, TriggerSequence));
                    break;
            }

            return result;
        }
    }
}
