namespace ZaldaTix.Common.Analyses.OWL
{
    /// <summary>
    /// Site types for OWL testing
    /// </summary>
    public enum OwlSiteType
    {
        /// <summary>
        /// Type1 and Type2 take implicit values 1 and 2.
        /// </summary>
        None = 0,

        /// <summary>
        /// Each site has one profiler, no paired profiles.
        /// </summary>
        Type1,

        /// <summary>
        /// Each site has 2 profilers for each testing lane.
        /// </summary>
        Type2,
    }

    /// <summary>
    /// Sub window types - OWL currently uses "Inputs" and "Results" sub windows
    /// </summary>
    public enum OwlViewType
    {
        /// <summary>
        /// Members take implicit values, so the order must not change.
        /// </summary>
        Undefined = 0,

        /// <summary>
        /// Sub window for different width values
        /// </summary>
        Inputs,

        /// <summary>
        /// Sub window for pyramid and grinding results
        /// </summary>
        Results,

        /// <summary>
        /// Sub window for grinding side
        /// </summary>
        Grinding,
    }
}
