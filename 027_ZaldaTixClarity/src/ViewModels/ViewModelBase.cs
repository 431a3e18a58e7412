using CommunityToolkit.Mvvm.Messaging;
using ZaldaTix.Clarity.Services;

namespace ZaldaTix.Clarity.ViewModels
{
    /// <summary>
    /// Base of the main window's and the tools' view models: the application's services, the
    /// messenger they talk through, and a disposal hook.
    /// </summary>
    public abstract class ViewModelBase : Clarity.ViewModelBase, IDisposable
    {
        /// <summary>
        /// The application's root provider, set once by App at start.
        /// </summary>
        public static IServiceProvider _ServiceProvider { get; set; } = null!;

        public ICommandHandlerService? CommandHandlerService { get; set; }

        public IMessenger Messenger { get; } = WeakReferenceMessenger.Default;

        protected virtual void OnDispose()
        {
        }

        public void Dispose()
        {
            Messenger.UnregisterAll(this);
            OnDispose();
            GC.SuppressFinalize(this);
        }
    }
}
