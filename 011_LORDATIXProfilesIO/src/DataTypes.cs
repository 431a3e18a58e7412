namespace LORDATIX.Profiles.IO
{
    /// <summary>
    /// Type codes of a PPF metadata record, as PPFReader reads them.
    /// </summary>
    internal enum DataTypes
    {
        Int32 = 3,
        Double = 5
    }
}
