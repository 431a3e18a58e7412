using CommunityToolkit.Mvvm.Messaging.Messages;

namespace ZaldaTix.Clarity.Messages
{
    /// <summary>
    /// Asks the main view model to open a folder of scans; the value is the folder's path.
    /// </summary>
    public sealed class OpenSourceMessage : ValueChangedMessage<string>
    {
        public OpenSourceMessage(string path) : base(path)
        {
        }
    }
}
