using System.Globalization;
using System.IO;

namespace ZaldaTix.Clarity.Api.IO
{
    /// <summary>A header line, then one "distance TAB elevation" line a sample, in metres.</summary>
    public class TsvProfileWriter : ProfileWriter
    {
        public TsvProfileWriter(string path) : base(path)
        {
        }

        protected override void Write(Stream stream, PavementImageInfo info, float[] positions, float[] elevations, string name)
        {
            using var writer = new StreamWriter(stream);
            writer.WriteLine("Distance (m)\tElevation (m)");
            for (int i = 0; i < positions.Length; i++)
            {
                writer.WriteLine(positions[i].ToString("R", CultureInfo.InvariantCulture) + "\t" + elevations[i].ToString("R", CultureInfo.InvariantCulture));
            }
        }
    }
}
