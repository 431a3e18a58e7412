/*
 * Groups one named set of display formats, one for each measured quantity, with every DataFormat
 * created up front so the factory can set its fields directly.
 */
namespace ZaldaTix.Clarity.Model
{
    public class DataFormatSpec
    {
        public string Name { get; set; } = "";
        public DataFormat ShortDistance { get; set; } = new DataFormat();
        public DataFormat LongDistance { get; set; } = new DataFormat();
        public DataFormat Elevation { get; set; } = new DataFormat();
        public DataFormat Speed { get; set; } = new DataFormat();
    }
}
