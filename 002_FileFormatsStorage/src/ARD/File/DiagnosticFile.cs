/*
 * Reads a diagnostic buffer as ASCII text, either as a list of non-empty lines or as one string
 * stored on the run record. Both methods swallow errors.
 */
using System;
using System.IO;
using System.Text;

namespace FileFormatsStorage.ARD.File
{
    internal class DiagnosticFile
    {
        public static string[] Read(MemoryStream ms)
        {
            // Stays empty if decoding or splitting throws.
            string[] data = new string[0];
            try
            {
                // Splitting on both CR and LF and dropping empties means "a\r\n\r\nb" yields ["a",
                // "b"], so blank lines are lost.
                data = Encoding.ASCII.GetString(ms.ToArray()).Split(new char[] { '\r', '\n' }, StringSplitOptions.RemoveEmptyEntries);
            }
            catch (Exception e)
            {
                Console.WriteLine(e);
            }

            return data;
        }

        internal static void Read(ref FenveDor.RaltalinData ad, MemoryStream ms)
        {
            try
            {
                // On failure ad.Diagnostics keeps its previous value.
                ad.Diagnostics = System.Text.Encoding.ASCII.GetString(ms.ToArray());
            }
            catch (Exception)
            {
                // fail silently
            }
        }
    }
}
