namespace LORDATIX
{
    /// <summary>
    /// Describes the operation result when processing a file source.
    /// </summary>
    public sealed class FileSourceResult
    {
        public eFileSourceResult Result { get; }

        public string Description { get; }

        public FileSourceResult(eFileSourceResult aResult, string aDescription)
        {
            // Description is never null: a null argument is stored as an empty string.
            if (aDescription == null)
            {
                Description = string.Empty;
            }
            else
            {
                Description = aDescription;
            }

            Result = aResult;
        }
    }
}
