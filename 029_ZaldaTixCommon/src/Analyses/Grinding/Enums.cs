namespace ZaldaTix.Common.Analyses.Grinding
{
    /// <summary>
    /// Defines options for grinding status
    /// </summary>
    public enum eGrindStatus : byte
    {
        /// <summary>
        /// Stored as one byte per sample in the native status array. The members after Undefined
        /// take 1, 2 and 3 implicitly, so their order must not change.
        /// </summary>
        Undefined = 0,

        None,

        /// <summary>
        /// The profile was under the limit defined by the profilograph simulation
        /// </summary>
        UnderLimit,

        /// <summary>
        /// The profile was over the limit defined by the profilograph simulation
        /// </summary>
        OverLimit,
    }

    /// <summary>
    /// Members take implicit values 0 to 6, so inserting a member shifts the values marshaled as
    /// I4.
    /// </summary>
    public enum eGrindingDirection
    {
        Undefined = 0,

        /// <summary>
        /// Grind the profile in the same direction (forward) as the inertial profiler.
        /// </summary>
        Forward,

        /// <summary>
        /// Grind the profile in the opposite direction (reverse) of the inertial profiler.
        /// </summary>
        Reverse,

        ForwardForward,

        ReverseReverse,

        ForwardReverse,

        ReverseForward
    }
}
