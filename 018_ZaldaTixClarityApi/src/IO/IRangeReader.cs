namespace ZaldaTix.Clarity.Api.IO
{
    /// <summary>
    /// Serves range samples: raw 16-bit values, or elevations already registered by the format
    /// (in millimetres, as CrgFileReader gives them). Either may be empty.
    /// </summary>
    public interface IRangeReader
    {
        ushort[] GetUnregisteredValues();
        float[] GetRegisteredValues();
    }
}
