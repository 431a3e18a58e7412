/*
 * Serializable record of a note text, its time, its offset in feet and a user flag.
 */
using System;

namespace FenveDor
{
    [Serializable]
    public struct NoteMarker
    {
        public double OffsetFeet;
        public DateTime Time;
        public string Note;
        public bool UserNote;
    }
}
