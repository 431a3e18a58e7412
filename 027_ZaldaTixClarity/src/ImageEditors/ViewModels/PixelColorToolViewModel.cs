using CommunityToolkit.Mvvm.ComponentModel;
using ZaldaTix.Clarity.Effects;
using ZaldaTix.Clarity.ViewModels;
using ZaldaTix.Clarity.Services;
using Microsoft.Extensions.DependencyInjection;

namespace ZaldaTix.Clarity.ImageEditors.ViewModels
{
    /// <summary>
    /// Represents ViewModel for the Effect pixel color picker.
    /// </summary>
    public partial class PixelColorToolViewModel : Clarity.ViewModels.ViewModelBase
    {
        public PixelColorToolViewModel()
        {
            // Resolves the command handler from the service provider, so the service must be
            // registered before this tool is built.
            CommandHandlerService = _ServiceProvider.GetRequiredService<ICommandHandlerService>();
        }
        
        /// <summary>
        /// Gets the tool's display name.
        /// </summary>
        public override string ToString()
        {
            return Strings.PixelColorToolName;
        }

        protected override void OnDispose()
        {
        }
    }
}
