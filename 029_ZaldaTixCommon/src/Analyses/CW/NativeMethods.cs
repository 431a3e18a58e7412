/*
 * Declares the native curl and warp routine in TGF_PV.dll and the site struct it takes by
 * reference. The struct uses sequential layout, so field order is part of the native interface.
 */
using System.Runtime.InteropServices;

namespace ZaldaTix.Common.Analyses.CW
{
    internal sealed class NativeMethods
    {
        #region --> Structs <--

        [StructLayout(LayoutKind.Sequential)]
        internal struct SiteStructureInfo
        {
            /// <summary>
            /// The analyzer fills these fields in inches, psi, unitless and SpcWtPsiPerInch, in
            /// that order.
            /// </summary>
            public float PccThickness;
            public float PccModulus;
            public float PccPoissonRatio;
            public float KValue;
        }

        #endregion --> Structs <--

        #region --> DLL Imports <--

        private const string DllPath = "TGF_PV.dll";

        #region --> Curl Warp Analysis <--

        /// <summary>
        /// With no EntryPoint given, the method name itself is the exported symbol. The analyzer
        /// allocates each Out array with jointCount - 1 elements, one per slab.
        /// </summary>
        [DllImport(DllPath, CharSet = CharSet.Ansi, CallingConvention = CallingConvention.StdCall)]
        internal static extern int TGF_2GCI_PV4_dlldrv
        (
            [In] int profileLength,
            [In] int jointCount,
            [In] float sampleInterval,
            [In] float syncOffset,
            [In] float jointRange,
            [In] ref SiteStructureInfo siteInfo,
            [In] float[] profileElevation,
            [In] float[] jointLocations,
            [Out] float[] slabPseudoRadius,
            [Out] float[] slabPseudoGradient,
            [Out] int[] curveFitErrorCode,
            ref FortranEvent FortranEvent
        );

        #endregion --> Curl Warp Analysis <--

        #endregion --> DLL Imports <--
    }
}
