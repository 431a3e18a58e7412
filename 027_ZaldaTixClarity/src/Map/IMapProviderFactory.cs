/*
 * Contract for creating a Telerik MapProviderBase instance.
 */
using Telerik.Windows.Controls.Map;

namespace ZaldaTix.Clarity.Map
{
    public interface IMapProviderFactory
    {
        MapProviderBase Create();
    }
}
