namespace ZaldaTix.Clarity
{
    internal partial class MainViewModel
    {
    }
}
