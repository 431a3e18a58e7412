using System;

namespace FenveDor
{
    /// <summary>
    /// Settings of the transverse profile camera recorded with a run.
    /// </summary>
    [Serializable]
    public class TpsData
    {
        public TpsData(string serialNumber, double exposureTime, bool reverseX, bool reverseY)
        {
            SerialNumber = serialNumber;
            ExposureTime = exposureTime;
            ReverseX = reverseX;
            ReverseY = reverseY;
        }

        public string SerialNumber { get; private set; }
        public double ExposureTime { get; private set; }
        public bool ReverseX { get; private set; }
        public bool ReverseY { get; private set; }
    }
}
