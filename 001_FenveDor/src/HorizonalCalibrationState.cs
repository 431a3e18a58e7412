namespace FenveDor
{
    public enum HorizonalCalibrationState
    {
        //The horizontal calibration is valid.
        Successful = 0,
        //The horizontal calibration failed because one or more measurements was out of range.
        Invalid_OutOfRange = 1,
        //The horizontal calibration failed because less than four measurements were taken.
        Invalid_TooFewPoints = 2,
        //The horizontal calibration failed because not enough measurements were taken over a long enough range.
        Invalid_NotLongEnough = 3,
        //The horizontal calibration failed because its distance estimate is outside the allowed error.
        Invalid_max_error = 4
    }
}
