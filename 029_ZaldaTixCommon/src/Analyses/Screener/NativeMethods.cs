/*
 * Declares stdcall P/Invoke entry points in TGF_PV.dll for the screener's high-pass, low-pass and
 * skew checks. Each call takes the point count, the elevation array and the sample interval,
 * writes its classification to an out enum, and takes a FortranEvent by ref. The returned int is
 * the status that the Analyzer compares with 1.
 */
using System.Runtime.InteropServices;

namespace ZaldaTix.Common.Analyses.Screener
{
    /// <summary>
    /// Commonly used interop calls.
    /// </summary>
    internal sealed class NativeMethods
    {
        /// <summary>
        /// This is a bare file name, so the DLL is found by the normal native library search order
        /// at first call.
        /// </summary>
        private const string DllPath = @"TGF_PV.dll";
        
        /// <summary>
        /// High Pass Filter
        /// </summary>
        [DllImport(DllPath, CharSet = CharSet.Ansi, CallingConvention = CallingConvention.StdCall)]
        internal static extern int TGF_HPF_dlldrv([In] int elevationLength, [In] float[] elevation, [In] float sampleInterval, out HighPassFilterSeverity severity, out float cutoffWavelength, ref FortranEvent FortranEvent);

        /// <summary>
        /// Low Pass Filter
        /// </summary>
        [DllImport(DllPath, CharSet = CharSet.Ansi, CallingConvention = CallingConvention.StdCall)]
        internal static extern int TGF_LPF_dlldrv([In] int elevationLength, [In] float[] elevation, [In] float sampleInterval, out LowPassFilterSeverity severity, out float cutoffWavelength, ref FortranEvent FortranEvent);

        /// <summary>
        /// Skew Analysis
        /// </summary>
        [DllImport(DllPath, CharSet = CharSet.Ansi, CallingConvention = CallingConvention.StdCall)]
        internal static extern int TGF_SKW_dlldrv([In] int elevationLength, [In] float[] elevation, [In] float sampleInterval, out SkewedPsdType skewedPsdType, ref FortranEvent FortranEvent);
    }
}
