using System.IO;

namespace ZaldaTix.Clarity.Model.Extensions
{
    public static class FileHelpers
    {
        /// <summary>
        /// Puts the suffix between the file name and its extension: "C:\scans\a.psi" with
        /// " - range" gives "C:\scans\a - range.psi".
        /// </summary>
        public static string AppendSuffix(string path, string suffix)
        {
            string extension = Path.GetExtension(path);
            return path.Substring(0, path.Length - extension.Length) + suffix + extension;
        }
    }
}
