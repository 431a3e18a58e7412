/*
 * Reads two laser profile values from a window onto the caller's buffer. By default they are
 * 32-bit signed integers divided by 2000. When built with Data16Bit, they are 16-bit raw values
 * scaled as /1638.4 - 20, as in MultiDevice. The static flags, shared by every instance, decide
 * which of the two go into Samples.
 */
using System;
using System.Collections.Generic;
using FenveDor;

namespace Packets.SixteenByte
{
    public class Profile32Bit
    {
        public static bool ODS1_Rs485 = true;
        public static bool ODS2_Rs485 = true;
        public bool Is16BitData;
        private ArraySegment<byte> _data;

        public Profile32Bit(ref byte[] Data, int Offset, int Count, bool Data16Bit = false)
        {
            _data = new ArraySegment<byte>(Data, Offset, Count);
            Is16BitData = Data16Bit;
        }

        public bool Laser1IsValid { get { return true; } }

        public double Laser1Profile
        {
            get
            {
                // Reads a BitConverter Int32 at offset 0; for example, 4000 gives 2.0. Laser 2
                // starts at byte 4 in both modes, so in 16-bit mode bytes 2 and 3 are never read.
                if (!Is16BitData) { return BitConverter.ToInt32(_data.Array, _data.Offset) / (2000.0); } //Old style profiles
                else { return ((_data.Array[_data.Offset] | (_data.Array[1 + _data.Offset] << 8)) / (1638.4)) - 20; } //Raw Value converted to inches, noted as "Profile" in this class.
            }
        }

        public bool Laser2IsValid { get { return true; } }

        public double Laser2Profile
        {
            get
            {
                if (!Is16BitData) { return BitConverter.ToInt32(_data.Array, _data.Offset + 4) / (2000.0); }
                else { return ((_data.Array[4 + _data.Offset] | (_data.Array[5 + _data.Offset] << 8)) / (1638.4)) - 20; }
            }
        }

        
        public List<Sample> Samples
        {
            get
            {
                List<Sample> samples = new List<Sample>();
                // Samples are chosen by the static flags, not by the IsValid properties, which
                // always return true.
                if (ODS1_Rs485) { samples.Add(new Sample(DefaultSamples.Profile_1.Profile, Laser1Profile)); }
                if (ODS2_Rs485) { samples.Add(new Sample(DefaultSamples.Profile_2.Profile, Laser2Profile)); }
                return samples;
            }
        }
    }
}
