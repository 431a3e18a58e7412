using System.Runtime.InteropServices;

namespace ZaldaTix.Common.Analyses.RSE
{
    internal sealed class NativeMethods
    {
        /// <summary>
        /// The DLL is resolved through the normal DLL search path at the first call.
        /// </summary>
        const string DllPath = "TGF_PV.dll";

        /// <summary>
        /// Pinvoke rse_dlldrv
        /// </summary>
        /// <param name="profileLength">Profile length</param>
        /// <param name="sampleInterval">Profile sample interval</param>
        /// <param name="straightedgeLength">Profiler Length</param>
        /// <param name="elevation">Elevation array</param>
        /// <param name="deviation">Deviation array output</param>
        /// <param name="rmsVerticalAcceleration">Output rms vertical acceleration</param>
        /// <param name="deviationStartIndex">Deviation output start index.</param>
        /// <param name="deviationStopIndex">Deviation output end index.</param>
        [DllImport(NativeMethods.DllPath,
            EntryPoint = "rse_dlldrv",
            CharSet = CharSet.Ansi,
            CallingConvention = CallingConvention.StdCall)]
        public static extern int RseDllDrv(
            [In] int profileLength,
            [In] float sampleInterval,
            [In] float straightedgeLength,
            [In] float[] elevation,
            [Out] float[] deviation,
            out float rmsVerticalAcceleration,
            out int deviationStartIndex,
            out int deviationStopIndex, ref FortranEvent fortranEvent);
    }
}
