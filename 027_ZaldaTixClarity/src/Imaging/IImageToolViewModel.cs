/*
 * Contract for view models that expose a Telerik image editor tool through Tool.
 */
using Telerik.Windows.Media.Imaging.Tools;

namespace ZaldaTix.Clarity.Imaging
{
    public interface IImageToolViewModel
    {
        ITool Tool { get; }
    }
}
