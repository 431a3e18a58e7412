/*
 * Turns one event byte into flags: bit 0 is start/stop, bit 1 is ignore (reported only when it
 * changes), bit 2 is marker (rate-limited) and bit 3 is extra. The static fields keep timing and
 * edge state that every instance shares. What a property returns therefore depends on earlier
 * reads by any instance and on the order of those reads.
 */
using System;
using FenveDor;

namespace Packets.SixteenByte
{
    public class Events
    {
        private static bool _lastIgnore = false;
        private static DateTime _lastMarker = DateTime.Now;
        private static DateTime _lastStart = DateTime.Now;

        private byte _rawData;

        public Events(byte Data) { _rawData = Data; }

        public bool NoEvents { get { return _rawData == 0x00; } }

        public bool StartStopEvent { get { if ((_rawData & 0x01) != 0) { _lastStart = DateTime.Now; return true; } else { return false; } } }

        public bool IgnoreEvent
        {
            get
            {
                // True when bit 1 differs from the value seen at the last read by any instance.
                // Reading it twice for the same byte gives true, then false.
                bool NewStateSet = !((((_rawData & 0x02) != 0) == _lastIgnore)); //Change detect edge
                _lastIgnore = (_rawData & 0x02) != 0;
                return NewStateSet;
            }
        }

        public bool MarkerEvent
        {
            get
            {
                bool Marker = false;
                // A marker needs bit 2 set, bit 0 clear, 500 ms since the last marker and 750 ms
                // since the last start. Evaluating StartStopEvent here also refreshes _lastStart
                // whenever bit 0 is set.
                if (((_rawData & 0x04) != 0) && !StartStopEvent && _lastMarker.AddMilliseconds(500) < DateTime.Now
                    && _lastStart.AddMilliseconds(750) < DateTime.Now)
                {
                    _lastMarker = DateTime.Now;
                    Marker = true;
                }
                return Marker;
            }
        }

        public bool ExtraEvent { get { return ((_rawData & 0x08) !=0); } }
    }
}
