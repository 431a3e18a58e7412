using System;

namespace FenveDor
{
    #region AuxTemperature

    /// <summary>
    /// Temperature Probes Details structure.
    /// </summary>
    [Serializable]
    public class AuxTemperature
    {
        public AuxTemperature()
        {
        }
    }

    #endregion  // AuxTemperature
}
