namespace UnitsLib
{
    /// <summary>
    /// Selects the station label format used by FormatStation.
    /// </summary>
    public enum StationUnits
    {
        English = 0,
        Metric,
        MileMarker,
        Distance,
        /// <summary>
        /// No station format.
        /// </summary>
        None,
        /// <summary>
        /// Whole miles plus the distance beyond them.
        /// </summary>
        MilesPlus
    }
}
