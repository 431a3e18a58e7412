/*
 * Reads five 16-bit little-endian values at byte offsets 0..9 of a window onto the caller's buffer
 * and turns them into profile samples. ArraySegment keeps a reference to that buffer, so later
 * writes to it show up in the results.
 */
using System;
using System.Collections.Generic;
using FenveDor;

namespace Packets.SixteenByte
{
    public class MultiDevice
    {
        private ArraySegment<byte> _data;

        public MultiDevice(ref byte[] Data, int Offset, int Count)
        {
            _data = new ArraySegment<byte>(Data, Offset, Count);
        }

        public bool Laser1IsValid { get { return true; }}
        /// <summary>
        /// Scaling examples: raw 0 gives -20, 32768 gives 0 and 65535 gives about 19.9994.
        /// </summary>
        public double Laser1Profile { get { return ((_data.Array[_data.Offset] | (_data.Array[1 + _data.Offset] << 8)) / (1638.4)) - 20; } }

        public bool Laser2IsValid { get { return true; } }
        public double Laser2Profile { get { return ((_data.Array[2 + _data.Offset] | (_data.Array[3 + _data.Offset] << 8)) / (1638.4)) - 20; } }

        /// <summary>
        /// An all-zero byte pair counts as no reading. Lasers 3 and 5 are returned as raw integers,
        /// unlike the scaled lasers 1, 2 and 4.
        /// </summary>
        public bool Laser3IsValid { get { return (_data.Array[4 + _data.Offset] != 0 || _data.Array[5 + _data.Offset] != 0); } } //Sonic that can't be fixed
        public int Laser3Profile { get { return (_data.Array[4 + _data.Offset] | (_data.Array[5 + _data.Offset] << 8)); } }

        /// <summary>
        /// The zero check stops a missing laser 4 reading from showing up as -20 after scaling.
        /// </summary>
        public bool Laser4IsValid { get { return (_data.Array[6 + _data.Offset] != 0 || _data.Array[7 + _data.Offset] != 0); } } //Sonic, Indexed Profile Height
        public double Laser4Profile { get { return ((_data.Array[6 + _data.Offset] | (_data.Array[7 + _data.Offset] << 8)) / (1638.4)) - 20; } }

        public bool Laser5IsValid { get { return (_data.Array[8 + _data.Offset] != 0 || _data.Array[9 + _data.Offset] != 0); } } //Multi-Frames
        public int Laser5Profile { get { return (_data.Array[8 + _data.Offset] | (_data.Array[9 + _data.Offset] << 8)); } }

        
        public List<Sample> Samples
        {
            get
            {
                List<Sample> samples = new List<Sample>();
                // Lasers 1 and 2 are always added, so the list holds two to five samples, in laser
                // order.
                if (Laser1IsValid) { samples.Add(new Sample(DefaultSamples.Profile_1.Profile, Laser1Profile)); }
                if (Laser2IsValid) { samples.Add(new Sample(DefaultSamples.Profile_2.Profile, Laser2Profile)); }
                if (Laser3IsValid) { samples.Add(new Sample(DefaultSamples.Profile_3.Profile, Laser3Profile)); }
                if (Laser4IsValid) { samples.Add(new Sample(DefaultSamples.Profile_4.Profile, Laser4Profile)); }
                if (Laser5IsValid) { samples.Add(new Sample(DefaultSamples.Profile_5.Profile, Laser5Profile)); }
                return samples;
            }
        }
    }
}
