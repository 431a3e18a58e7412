using System.Runtime.InteropServices;
using LORDATIX.Units;

namespace ZaldaTix.Common.Filters
{
    /// <summary>
    /// This wrapper is for the FORTRAN filter in the native filter DLL.
    /// FORTRAN filter parameters are mirrored in this class.
    /// INPUT and OUTPUT must be float data type IF THE FILTER LIBRARY WAS COMPILED FOR FLOAT IN FORTRAN.
    /// INPUT and OUTPUT must be double data type IF THE FILTER LIBRARY WAS COMPILED FOR DOUBLE IN FORTRAN.
    /// </summary>
    public sealed class NativeMethods
    {
        #region Constants

        private const string DllPath = "BRAVAREN_PV.dll";

        #endregion Constants

        #region Public Types

        /// <summary>
        /// The field order and types must match the native structure exactly, because it is passed
        /// by reference across the boundary. The native side writes OutputStartIndex and
        /// OutputStopIndex back into it.
        /// </summary>
        [StructLayout(LayoutKind.Sequential)]
        public struct FilterConditioning
        {
            public eFilterMainType MainFilterType;
            public eFilterSubType SubFilterType;
            public eFilterOutputType OutputType;
            public eLORDATIXYesNo Apply250mmFilter;
            public float InitializationBaseLength;
            public float LongWavelengthCutoff;
            public float ShortWavelengthCutoff;
            public float Velocity;
            public float PowerWeighting;
            public int OutputStartIndex;
            public int OutputStopIndex;
        };
        #endregion Public Types

        #region Methods

        /// <summary>
        /// Arrays are marshalled as float, so they must match the float build of the library. The
        /// output array must be at least numPoints long.
        /// </summary>
        [DllImport(DllPath, CallingConvention = CallingConvention.StdCall, CharSet = CharSet.Ansi,
            EntryPoint = "BRAVARENFilter")]
        internal static extern FortranReturnValue BRAVARENFilter([In] int numPoints, [In] int startIndex, [In] int stopIndex,
            [In] float sampleInterval,
            [In] ref FilterConditioning parameters, [In] float[] elevation, [Out] float[] filteredElevation,
            ref FortranEvent FortranEvent);

        #endregion Methods
    }
}
