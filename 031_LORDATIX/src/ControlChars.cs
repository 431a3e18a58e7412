using System.Linq;


namespace LORDATIX

{
    // ---------------------------------------------------------------------------------------

    // ControlChars

    /// <summary>
    /// Define constant control characters.
    /// </summary>
    public class ControlChars
    {
        /// <summary>
        /// Represents a constant for carriage return.
        /// </summary>
        public const char Cr = '\r';

        /// <summary>
        /// Represents a constant for line feed.
        /// </summary>
        public const char Lf = '\n';

        /// <summary>
        /// Represents a constant for tab.
        /// </summary>
        public const char Tab = '\t';

        /// <summary>
        /// Represents a constant for carriage return, line feed.
        /// </summary>
        public const string CrLf = "\r\n";

        /// <summary>
        /// Represents a constant for line feed, carriage return.
        /// </summary>
        public const string LfCr = "\n\r";

        /// <summary>
        /// Represents a constant for a new line (carriage return, line feed).
        /// </summary>
        public const string NewLine = "\r\n";

        /// <summary>
        /// Represents a constant for the null character.
        /// </summary>
        public const char NullChar = '\0';

        // Constructor
        #region Constructor

        // --------------------------------------------------------------------------------

        // Instantiate
        /// <summary>
        /// Keeps this class, which holds only constants, from being instantiated.
        /// </summary>
        private ControlChars()
        {
        }

        #endregion Constructor
    }
}
