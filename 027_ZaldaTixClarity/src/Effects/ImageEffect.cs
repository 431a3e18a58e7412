using System.Collections.ObjectModel;
using CommunityToolkit.Mvvm.ComponentModel;

namespace ZaldaTix.Clarity.Effects
{
    /// <summary>
    /// Base of the image effects and pickers, which notify their changes like view models.
    /// </summary>
    public abstract class ObservableEffect : ObservableObject
    {
    }

    /// <summary>
    /// An effect the effects combo box offers; EffectsFactory makes none yet, so the list is empty.
    /// </summary>
    public abstract class ImageEffect : ObservableEffect
    {
    }

    /// <summary>
    /// The effects the main window shows controls for.
    /// </summary>
    public class ImageEffectUIMappingsCollection : ObservableCollection<ImageEffect>
    {
    }
}
