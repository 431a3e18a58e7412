/*
 * Declares the P/Invoke entry in TGF_PV.dll that computes joint faulting from elevation samples
 * and joint locations, using the stdcall convention.
 */
using System.Runtime.InteropServices;

namespace ZaldaTix.Common.Analyses.AFM
{
    public sealed class NativeMethods
    {
        #region --- DLL Imports ---

        private const string DllPath = "TGF_PV.dll";

        /// <summary>
        /// The joint locations are doubles here, while the curl and warp entry takes floats. The
        /// faulting array is marked Out, so the caller must allocate it before the call.
        /// </summary>
        [DllImport(DllPath, EntryPoint = "joint_fault_dlldrv", CharSet = CharSet.Ansi, CallingConvention = CallingConvention.StdCall)]
        public static extern int JointFaultDllDrv(
            [In] int profileLength,
            [In] int jointCount,
            [In] float sampleInterval,
            [In] float jointWindow,
            [In] float[] elevation,
            [In] double[] jointLocations,
            [Out] float[] faulting,
            ref FortranEvent FortranEvent
            );

        #endregion --- DLL Imports <--
    }
}
