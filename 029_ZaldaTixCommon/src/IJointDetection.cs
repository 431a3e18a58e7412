/*
 * Contract for finding joints in elevation data using a chosen method, nominal spacing and
 * skewed-joint option; FindJoints takes location and note arrays and returns a boolean.
 */
using LORDATIX.Profiles;

namespace ZaldaTix.Common
{
    /// <summary>
    /// Detects joints in a profile
    /// </summary>
    public interface IJointDetection
    {
        eJointIDMethod DetectionMethod { get; set; }

        float NominalSpacing { get; set; }

        bool UseSkewedJoints { get; set; }

        bool FindJoints(float sampleInterval, float[] elevation, double[] locations, eJointNote[] description);
    }
}
