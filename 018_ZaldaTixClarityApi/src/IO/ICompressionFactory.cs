namespace ZaldaTix.Clarity.Api.IO
{
    /// <summary>Creates the readers of PSI data blocks stored with the Zip codec.</summary>
    public interface ICompressionFactory
    {
        ICompressionReader CreateReader();
    }
}
