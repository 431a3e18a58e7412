/*
 * Holds the outcome of one horizontal calibration run: its state, calibration factor, triggers per
 * foot, change from the previous value and distance tested, all fixed by the constructor.
 */
namespace FenveDor
{
    public class HorizonalCalibrationResult
    {
        public HorizonalCalibrationState Result { get; private set; }

        public double HorizontalCalibrationFactor { get; private set; }

        public double TriggersPerFoot { get; private set; }

        public double ChangeFromPrevious { get; private set; }

        public double MetersTested { get; private set; }

        /// <summary>
        /// Only the Successful state counts as valid, whatever numbers the other fields hold.
        /// </summary>
        public bool IsValid { get { return Result == HorizonalCalibrationState.Successful; } }

        public HorizonalCalibrationResult(HorizonalCalibrationState result,
                                          double hcf,
                                          double tpf,
                                          double delta,
                                          double test)
        {
            Result = result;
            HorizontalCalibrationFactor = hcf;
            TriggersPerFoot = tpf;
            ChangeFromPrevious = delta;
            MetersTested = test;
        }

    }
}
