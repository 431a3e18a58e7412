/*
 * Reads the first line of a one-wire log and, if it is bracketed, parses it as a
 * ComLoggingFunction. Every branch of the switch does nothing, so ad is left as it was.
 */
using FenveDor;
using FileFormatsStorage.ARD.Header;
using System.IO;

namespace FileFormatsStorage.ARD.File
{
    /// <summary>
    /// OneWireReader
    /// </summary>
    internal class OneWireReader
    {
        internal static
        void Read(MemoryStream ms, ref RaltalinData ad)
        {
            #region Deserialize header to get port function.
            StreamReader reader = new StreamReader(ms);

            string header = reader.ReadLine();

            // An empty stream or a line without brackets skips parsing.
            if (header != null && header.StartsWith("[") && header.EndsWith("]"))
            {
                header = header.Substring(1, header.Length - 2);
                ComLoggingFunction clf;
                // On a failed parse clf keeps the enum's default value.
                System.Enum.TryParse(header, out clf);

                switch (clf)
                {
                    case ComLoggingFunction.Undefined:
                        break;
                    default:
                        break;
                }
            }

            #endregion
        }
    }
}
