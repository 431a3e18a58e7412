/*
 * Defines a sequential-layout struct for native calls that holds profile and filter start and stop
 * indices, the sample interval and nested filter conditioning settings. Because the layout is
 * sequential, the field order must match the native definition.
 */
using ZaldaTix.Common.Filters;
using System.Runtime.InteropServices;

namespace ZaldaTix.Common.Analyses.CC
{
    public sealed class NativeMethods
    {
        #region --- Structs ---

        [StructLayout(LayoutKind.Sequential)]
        public struct CCProfileInfo
        {
            public int ProfileStartIndex;
            public int ProfileStopIndex;
            public int FilterStartIndex;
            public int FilterStopIndex;
            public float SampleInterval;

            public Filters.NativeMethods.FilterConditioning FilterSettings;
        }

        #endregion --- Structs <> --- 
    }
}
