using System;
using System.Globalization;
using System.IO;
using System.Text;

namespace ZaldaTix.Clarity.Api.IO
{
    /// <summary>
    /// Reads the text header of an OpenCRG file, up to the data marker "$$$$", for the GPS
    /// position of the reference line's start: REFERENCE_LINE_START_LAT and
    /// REFERENCE_LINE_START_LON in the $ROAD_CRG block, in degrees. They stay NaN when absent.
    /// </summary>
    public sealed class CrgParser : IDisposable
    {
        private readonly StreamReader _reader;

        public CrgParser(Stream stream)
        {
            _reader = new StreamReader(stream, Encoding.ASCII, false, 1024, leaveOpen: true);
        }

        public double Latitude { get; private set; } = double.NaN;

        public double Longitude { get; private set; } = double.NaN;

        public void Parse()
        {
            string? line;
            while ((line = _reader.ReadLine()) != null && !line.StartsWith("$$$$", StringComparison.Ordinal))
            {
                // A "!" starts a comment; a setting reads NAME = value.
                int comment = line.IndexOf('!');
                string text = comment >= 0 ? line.Substring(0, comment) : line;
                int equals = text.IndexOf('=');
                if (equals < 0)
                    continue;

                string name = text.Substring(0, equals).Trim().ToUpperInvariant();
                if (!double.TryParse(text.Substring(equals + 1).Trim(), NumberStyles.Float, CultureInfo.InvariantCulture, out double value))
                    continue;

                if (name == "REFERENCE_LINE_START_LAT")
                    Latitude = value;
                else if (name == "REFERENCE_LINE_START_LON")
                    Longitude = value;
            }
        }

        public void Dispose() => _reader.Dispose();
    }
}
