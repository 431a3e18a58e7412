/*
 * Lists output quantities, with their inch-based units in the names.
 */
using Analysis.Profile;
using Analysis.Interpolation;
using UnitsLib;

namespace Analysis.RTP
{
    public enum RtpOutput
    {
        DisplacementIn,
        VelocityInSec,
        AccelerationInSqSec,
        AIn,
        BIn,
        CIn,
    }
}
