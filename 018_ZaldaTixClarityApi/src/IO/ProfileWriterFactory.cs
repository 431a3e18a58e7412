namespace ZaldaTix.Clarity.Api.IO
{
    public class ProfileWriterFactory : IProfileWriterFactory
    {
        public IProfileWriter? Create(string path, ProfileFileFormat format) => format switch
        {
            ProfileFileFormat.PPF105 => new PpfProfileWriter(path, "1.05"),
            ProfileFileFormat.PPF106 => new PpfProfileWriter(path, "1.06"),
            ProfileFileFormat.TSV => new TsvProfileWriter(path),
            _ => null,
        };
    }
}
