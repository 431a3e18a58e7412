namespace FenveDor
{
    /// <summary>
    /// None is 0 even though it is declared last.
    /// </summary>
    public enum eODS
    {
        ODS_1 = 1,
        ODS_2 = 2,
        ODS_3 = 3,
        ODS_4 = 4,
        ODS_5 = 5,
        LEFT = 6,
        /// <summary>
        /// The second profile of an imported ASCII file.
        /// </summary>
        IPC = 7,
        /// <summary>
        /// The first profile of an imported ASCII file.
        /// </summary>
        Profile = 8,
        None = 0
    }
}
