namespace ZaldaTix.Clarity.Services
{
    /// <summary>
    /// The service the view models hold for handling their commands; no caller asks it for
    /// anything yet.
    /// </summary>
    public interface ICommandHandlerService
    {
    }

    public class CommandHandlerService : ICommandHandlerService
    {
    }
}
