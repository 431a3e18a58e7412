/*
 * Supplies the view models for the profile-selector and ruler image tools. Each call builds a new
 * tool and a new view model. Ruler view models share the injected number formatter.
 */
using ZaldaTix.Clarity.Model;
using System.Windows.Media;

namespace ZaldaTix.Clarity.Imaging
{
  public class ImageToolsFactory : IImageToolsFactory
  {
    private readonly INumberFormatter _numberFormatter;

    public ImageToolsFactory(INumberFormatter numberFormatter)
    {
      _numberFormatter = numberFormatter;
    }

    public ProfileSelectorViewModel CreateProfileSelectorViewModel()
    {
      // The profile selector is drawn in red with a value of 2 for its second constructor
      // argument.
      return new ProfileSelectorViewModel(new ProfileSelectorTool(Colors.Red, 2));
    }

    public RulerViewModel CreateRulerViewModel()
    {
      return new RulerViewModel(new RulerTool(), _numberFormatter);
    }
  }
}
