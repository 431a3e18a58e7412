/*
 * Exposes the sixteen bits of a two-byte status word as named booleans, and treats input of any
 * other length as all bits set.
 */
using System.Collections;

namespace Packets.DigitalNetworkModules
{
    public class EpsonFlag
    {
        private BitArray _flags;

        public EpsonFlag(byte[] flags)
        {
            // BitArray numbers bits from the least significant bit of the first byte, so index 8
            // is bit 0 of the second byte. Bytes {0x01, 0x80} set EA and ND_Temp.
            if (flags.Length == 2) _flags = new BitArray(flags);
            else _flags = new BitArray(16, true);
        }

        public bool ND_Temp { get { return _flags[15]; } }
        public bool ND_XGryo { get { return _flags[14]; } }
        public bool ND_YGryo { get { return _flags[13]; } }
        public bool ND_ZGryo { get { return _flags[12]; } }
        public bool ND_XACCL { get { return _flags[11]; } }
        public bool ND_YACCL { get { return _flags[10]; } }
        public bool ND_ZACCL { get { return _flags[9]; } }
        public bool RO { get { return _flags[8]; } }
        public bool ND_XDLTA { get { return _flags[7]; } }
        public bool ND_YDLTA { get { return _flags[6]; } }
        public bool ND_ZDLTA { get { return _flags[5]; } }
        public bool ND_XDLTV { get { return _flags[4]; } }
        public bool ND_YDLTV { get { return _flags[3]; } }
        public bool ND_ZDLTV { get { return _flags[2]; } }


        public bool EA { get { return _flags[0]; } }
    }
}
