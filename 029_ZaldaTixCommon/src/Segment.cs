using System;
using System.Collections.ObjectModel;
using System.Diagnostics;
using System.Runtime.CompilerServices;
using LORDATIX;
using LORDATIX.Collections;
using LORDATIX.Properties;
using Math = System.Math;

namespace ZaldaTix.Common
{
    /// <summary>
    /// This class is the base object for segment objects.  
    /// </summary>
    public class Segment : IKey<string>
    {
        /// <summary>
        /// Initialize the possible properties.  All segments contain start and stop location.
        /// </summary>
        public Segment()
        {
            // Each segment gets a new GUID as its key.
            Key = Guid.NewGuid().ToString("D");
            StartIndex = new(0);
            StopIndex = new(0);
            Route = [];
        }

        /// <summary>
        /// Gets and sets the start index for the section in the array of locations. 
        /// </summary>
        public virtual TGInt32 StartIndex { get; }

        /// <summary>
        /// Gets and sets the end index for the section in the array of locations. 
        /// </summary>
        public virtual TGInt32 StopIndex { get; }

        public Collection<PointD> Route { get; }

        public string Key { get; protected set; }

        /// <summary>
        /// Returns (-1, -1) when there is no overlap. Otherwise it returns the clipped range,
        /// shifted by boundaryStart when relative. For example, 10..50 against 30..80 (relative)
        /// gives 0..20.
        /// </summary>
        public (int boundaryStart, int boundaryStop) Intersect(int boundaryStart, int boundaryStop, bool relative)
        {
            int myStartIndex = StartIndex.GetValue();
            int myStopIndex = StopIndex.GetValue();

            //If relative is true then the array we want is profile based, the os's are data file based.
            int fileOffset = relative ? boundaryStart : 0;
            // If the given section's start index is greater than our stop index,
            // or our start index is greater than the given section's stop,
            // then the sections don't intersect.
            if (((myStopIndex < boundaryStart) || (myStartIndex > boundaryStop)))
            {
                myStartIndex = -1;
                myStopIndex = -1;
            }
            else
            {
                myStartIndex = Math.Max(myStartIndex, boundaryStart) - fileOffset;
                myStopIndex = Math.Min(myStopIndex, boundaryStop) - fileOffset;
            }
            return (myStartIndex, myStopIndex);
        }
	}


    /// <summary>
    /// This class is the base object for segment objects that are temporary for use in sorting and displaying
    /// points on a profile chart.
    /// </summary>
    [DebuggerDisplay("Start: {StartIndex}, Stop: {StopIndex}")]
    public class Segment2(int startIndex, int stopIndex)
    {
        public int StartIndex { get;  } = startIndex;
        public int StopIndex { get; } = stopIndex;
    }
}
