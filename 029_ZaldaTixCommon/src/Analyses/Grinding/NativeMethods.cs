/*
 * P/Invoke declarations into TGF_PV.dll for the two-channel must-grind analysis and the one- and
 * two-channel grind simulations, plus the sequential structs they take. Enum parameters and enum
 * struct fields travel as 4-byte integers. The exception is eGrindStatus, which is byte-based, so
 * each status output element is one byte. ByValArray fields are marshaled inline with a fixed
 * SizeConst length, so the native side always sees exactly that many elements.
 */
using System.Runtime.InteropServices;

namespace ZaldaTix.Common.Analyses.Grinding
{
    public static class NativeMethods
    {
        #region --- DLL Imports ---

        private const string DllPath = "TGF_PV.dll";

        #region --- Must Grind Analysis ---

        /// <summary>
        /// Ride quality criteria for short continuous, long continuous and fixed interval
        /// evaluation, the must-grind settings and the grinder setup are all passed by reference.
        /// The status array is Out, so the caller allocates it.
        /// </summary>
        [DllImport(DllPath, CharSet = CharSet.Ansi, CallingConvention = CallingConvention.StdCall)]
        internal static extern int mustgrind_2chan_PV4_dlldrv
        (
            [In] int ProfileLength,
            [In] float StepSize,

            [In] eLORDATIXYesNo Use250mmFilter,
            [In] ref RideQualityforGrind ShortContinuous,
            [In] ref RideQualityforGrind LongContinuous,
            [In] ref RideQualityforGrind FixedInterval,
            [In] ref MustGrindSettingsPV4 MustGrindSettings,
            [In] ref GrinderSetupPV4 GrinderSetup,

            [In] float[] Profile1,
            [In] float[] Profile2,
            [Out] eGrindStatus[] GrindStatus,
            ref FortranEvent FortranEvent
        );

        #endregion --- Must Grind Analysis ---

        #region --- Grind Simulation ---

        /// <summary>
        /// numGrindAreas is passed separately from the grindAreas array, so it must agree with the
        /// array length. Each area carries its own 1-based start and stop indices.
        /// </summary>
        [DllImport(DllPath, CharSet = CharSet.Ansi, CallingConvention = CallingConvention.StdCall)]
        internal static extern int grindsimu_1chan_PV4_dlldrv
        (
            [In] float sampleInterval,
            [In] int numGrindAreas,
            [In] int profileLength,

            [In] ref GrinderSetupPV4 grinderSetup,
            [In] GrindingMethod[] grindAreas,

            [In] float maxGrindingDepth, // mm
            [In] float[] profile,

            [Out] eGrindStatus[] grindStatus,

            ref FortranEvent aoEvent
        );

        /// <summary>
        /// Same inputs as the one-channel variant, but takes two elevation arrays, both described
        /// by the single profileLength.
        /// </summary>
        [DllImport(DllPath, CharSet = CharSet.Ansi, CallingConvention = CallingConvention.StdCall)]
        internal static extern int grindsimu_2chan_PV4_dlldrv
        (
            [In] float sampleInterval,
            [In] int numGrindAreas,
            [In] int profileLength,

            [In] ref GrinderSetupPV4 grinderSetup,
            [In] GrindingMethod[] grindAreas,

            [In] float maxGrindingDepth, // mm
            [In] float[] profile1,
            [In] float[] profile2,

            [Out] eGrindStatus[] grindStatus,

            ref FortranEvent aoEvent
        );

        #endregion --- Grind Simulation ---

        #endregion --- DLL Imports ---

        #region --- Structs ---

        /// <summary>
        /// Multiple grind areas
        /// </summary>
        [StructLayout(LayoutKind.Sequential)]
        public struct GrindingMethod
        {
            /// <summary>
            /// Number of passes for this grind area. Direction and HeadHeight each hold 10 inline
            /// entries.
            /// </summary>
            public int NumPasses;

            /// <summary>
            /// Each direction is marshaled as a 4-byte integer to match the enum's int underlying
            /// type.
            /// </summary>
            [MarshalAs(UnmanagedType.ByValArray, SizeConst = 10, ArraySubType = UnmanagedType.I4)]
            public eGrindingDirection[] Direction;

            [MarshalAs(UnmanagedType.ByValArray, SizeConst = 10, ArraySubType = UnmanagedType.R4)]
            public float[] HeadHeight;

            /// <summary>
            /// Start index (1-based) of the grinder
            /// </summary>
            public int StartIndex;

            /// <summary>
            /// Stop index (1-based) of the grinder
            /// </summary>
            public int StopIndex;
        }

        /// <summary>
        /// The machine configuration for grinding
        /// </summary>
        [StructLayout(LayoutKind.Sequential)]
        public struct GrinderSetupPV4
        {
            /// <summary>
            /// mm
            /// </summary>
            public float WheelBase;

            /// <summary>
            /// mm
            /// </summary>
            public float HeadPosition;

            /// <summary>
            /// mm
            /// </summary>
            public float TandemSpread;

            /// <summary>
            /// mm
            /// </summary>
            public float ShortWavelength;
        }

        [StructLayout(LayoutKind.Sequential)]
        public struct MustGrindSettingsPV4
        {
            /// <summary>
            /// Three yes/no options stored inline. Their meanings are not named here.
            /// </summary>
            [MarshalAs(UnmanagedType.ByValArray, SizeConst = 3, ArraySubType = UnmanagedType.I4)]
            public eLORDATIXYesNo[] GrindingOptions;

            public float MaximumGrindingDepth;
            public float MinimumGrindingLength;
            public float MinimumGrindingGap;
        }

        [StructLayout(LayoutKind.Sequential)]
        public struct RideQualityforGrind
        {
            /// <summary>
            /// Uses the 1/2 yes/no encoding, so a zeroed struct carries neither value. IndexType
            /// sends the RideQualityIndex numeric value.
            /// </summary>
            public eLORDATIXYesNo IsEnabled;
            public RideQualityIndex IndexType;
            public float SegmentLength;
            public float Threshold;
        }

        #endregion --- Structs ---
    }
}
