using System.Globalization;
using System.Resources;

namespace ZaldaTix.Clarity
{
    /// <summary>
    /// The program's own display strings, read from Strings.resx.
    /// </summary>
    internal static class Strings
    {
        private static readonly ResourceManager ResourceManager = new("ZaldaTix.Clarity.Strings", typeof(Strings).Assembly);

        public static string ProductName => ResourceManager.GetString(nameof(ProductName), CultureInfo.CurrentUICulture)!;

        public static string PixelColorToolName => ResourceManager.GetString(nameof(PixelColorToolName), CultureInfo.CurrentUICulture)!;
    }
}
