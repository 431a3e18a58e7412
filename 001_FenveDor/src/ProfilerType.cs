namespace FenveDor
{
    /// <summary>
    /// While ProfilerType is listed in the ADF, it is only relevant to old hardware and can only be encoded in a limited way.
    /// ProfileAlgorithm is preferred.
    /// </summary>
    public enum ProfilerType
    {
        /// <summary>
        /// The numbers are fixed so that encoded values stay the same.
        /// </summary>
        Manual = 0,

        Lightweight = 1,

        Hybrid = 2,

        HighSpeed = 3,

        RealTime = 4,

        HighSpeed_Texture = 5,

        Micro_Texture = 6,

        Compaction = 7,

        TransverseReference = 8,

        LaserThreeFoot = 9,

        P965 = 10,

        Unknown = 11
    }
}
