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
        None = 0
    }
}
