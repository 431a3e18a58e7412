namespace ZaldaTix.Clarity.Api.IO
{
    /// <summary>The file types a profile is exported as.</summary>
    public enum ProfileFileFormat
    {
        Unknown,
        /// <summary>The main program's profile format, version 1.05 (single precision only).</summary>
        PPF105,
        /// <summary>The main program's profile format, version 1.06 (with double values).</summary>
        PPF106,
        /// <summary>Tab-separated text: distance and elevation, one sample a line.</summary>
        TSV,
    }
}
