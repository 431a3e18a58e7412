/*
 * Declares the native profilograph routines and the structs passed to them through P/Invoke.
 * Struct fields use the default sequential layout, so the native code reads them in declaration
 * order, and reordering fields changes what it reads. Filter calls FProfilographTrace first and
 * FProfilographStats second, because the statistics take the trace and index range that the trace
 * routine produces.
 */
using System.Runtime.InteropServices;

namespace ZaldaTix.Common.Analyses.PG
{
    /// <summary>
    /// Allows for calling into the PG TGF_PV.dll methods
    /// </summary>
    public sealed class NativeMethods
    {
        private const string DllPath = "TGF_PV.dll";

        #region "STRUCTURES"

        internal struct FortranDefectStat
        {
            public int StartIndex;
            public int StopIndex;
            public float StartX;
            public float StartY;
            public float StopX;
            public float StopY;
            public float Height;
            /// <summary>
            /// An enum field marshals as its underlying int.
            /// </summary>
            public DefectType.ePGDefectType Type;
        }

        internal struct FortranDefectTemplate
        {
            public float BlankingBand;
            public float MinScallopWidth;
            public float MinScallopHeight;
            public float ScallopRounding;
            public float BumpCutoffHeight;
            public float BumpChordLength;
        }

        internal struct FortranLotStat
        {
            public int StartIndex;
            public int StopIndex;
            public float UpperBBStart;
            public float UpperBBStop;
            public float LowerBBStart;
            public float LowerBBStop;
            public float RawPI;
            public float RoundedPI;
        }

        #endregion

        #region "METHODS"

        /// <summary>
        /// Returns 1 on success. The input and output arrays are both arraySize long, and the two
        /// out indexes bound the valid part of the output trace.
        /// </summary>
        [DllImport(DllPath, CharSet = CharSet.Ansi, CallingConvention = CallingConvention.StdCall, EntryPoint = "pgfilt_dll")]
        internal static extern int FProfilographTrace(
            [In] int inputStartIndex,
            [In] int inputEndIndex,
            [In] float sampleInterval,
            [In] int numOffsets,
            [In] int arraySize,
            [In] float[] offsets,
            [In] float[] input,
            [Out] float[] output,
            out int outputStartIndex,
            out int traceStopIndex,
            ref FortranEvent FortranEvent);

        /// <summary>
        /// Returns 1 on success. lotsStats is marshalled both ways: the caller supplies each lot's
        /// start and stop index, and the array is copied back after the call. numDefects gives how
        /// many entries of defectStats the caller reads.
        /// </summary>
        [DllImport(DllPath, CharSet = CharSet.Ansi, CallingConvention = CallingConvention.StdCall, EntryPoint = "pgindex_dll")]
        internal static extern int FProfilographStats(
            [In] int inputStartIndex,
            [In] int inputEndIndex,
            [In] float sampleInterval,
            [In] ref FortranDefectTemplate defectTemplate,
            [In] int numPoints,
            [In] float[] trace,
            [In] int numLots,
            [In, Out] FortranLotStat[] lotsStats,
            out int numDefects,
            [Out] FortranDefectStat[] defectStats,
            out int numBumps,
            [Out] FortranDefectStat[] mustGrindStats,
            ref FortranEvent FortranEvent);

        #endregion
    }
}
