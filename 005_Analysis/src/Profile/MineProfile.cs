/*
 * Declares the algorithm choices and the contracts that profile builders implement; Pass and Stage
 * are handed to Butterworth.Reverse to pick the filter type and which of its two stages runs.
 */
using UnitsLib;

namespace Analysis.Profile
{
    #region Enums

    public enum ProfileAlgorithm
    {
        Legacy,
        Standard,
        StandardHighPass,
        StandardAdaptive,
        Kalman,
        KalmanSmoother
    }

    internal enum Pass { High, Low }
    /// <summary>
    /// Second follows First, so its value is 2.
    /// </summary>
    internal enum Stage { First = 1, Second }

    #endregion // Enums

    #region Interface

    public interface IProfileAlgorithm
    {
        double[] XSeconds { get; }
        double SpeedFirst { get; }
        double SpeedLast { get; }
        void GetValues(double seconds, out double p, out double a, out double h, out double v, out float t);
    }

    public interface IIntegration
    {
        double CutoffWavelength { get; }
        double Integrate(double Accel, double Laser, double SpeedInSec);
    }

    #endregion // Interface

}
