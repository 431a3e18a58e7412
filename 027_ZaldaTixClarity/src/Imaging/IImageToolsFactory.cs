/*
 * Contract for creating the two image tool view models: a profile selector and a ruler.
 */
namespace ZaldaTix.Clarity.Imaging
{
    public interface IImageToolsFactory
    {
        ProfileSelectorViewModel CreateProfileSelectorViewModel();
        RulerViewModel CreateRulerViewModel();
    }
}
