/*
 * Declares the stdcall entry point in TGF_PV.dll for single-channel joint identification, and the
 * settings struct passed to it by reference.
 */
using System.Runtime.InteropServices;
using LORDATIX.Profiles;

namespace ZaldaTix.Common
{
    internal sealed class NativeMethods
    {
        const string DllPath = @"TGF_PV.dll";

        [DllImport("TGF_PV.dll", EntryPoint = "joint_id_OneChannel_dlldrv", CharSet = CharSet.Ansi, CallingConvention = CallingConvention.StdCall)]
        internal static extern int joint_id_OneChannel_dlldrv(
            [In] float sampleInterval
            , [In] int pointCount
            , [In] float[] elevation
            , [Out] eJointNote[] note
            , [Out] double[] locations, [In] ref JointIDSettings settings, ref FortranEvent FortranEvent);

        /// <summary>
        /// The fields are laid out sequentially in declaration order. Their order and the trailing
        /// unused float therefore make up the layout the native side reads, and reordering or
        /// removing fields changes it.
        /// </summary>
        public struct JointIDSettings
        {
            public eJointIDMethod JointIDMethod;
            public eLORDATIXYesNo UseSkewedJoints;
            public float JointSpacing;
            private readonly float _;
        }
    }
}
