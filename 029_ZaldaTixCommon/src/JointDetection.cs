/*
 * Finds joints in one elevation channel by copying the detection settings into a native struct and
 * calling the native routine, which fills the caller's description and locations arrays. Success
 * means result code 1; the event filled by the call is not read.
 */
using LORDATIX.Profiles;

namespace ZaldaTix.Common
{
    public class JointDetection : IJointDetection
    {
        public bool UseSkewedJoints { get; set; }

        public eJointIDMethod DetectionMethod { get; set; }

        public float NominalSpacing { get; set; }

        public bool FindJoints(float sampleInterval, float[] elevation, double[] locations, eJointNote[] description)
        {
            NativeMethods.JointIDSettings settings = new NativeMethods.JointIDSettings
            {
                JointIDMethod = this.DetectionMethod,
                JointSpacing = this.NominalSpacing,
                UseSkewedJoints = this.UseSkewedJoints ? eLORDATIXYesNo.eLORDATIXYes : eLORDATIXYesNo.eLORDATIXNo
            };

            var fortranEvent = new FortranEvent();

            // The point count comes from elevation.Length, but description and locations are never
            // sized here.
            var resultCode = NativeMethods.joint_id_OneChannel_dlldrv(sampleInterval, elevation.Length, elevation, description, locations, ref settings, ref fortranEvent);
            return resultCode == 1;
        }
    }

}
