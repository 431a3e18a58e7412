/*
 * Contract for loading and saving Settings, each reporting success as a bool.
 */
namespace ZaldaTix.Clarity
{
    public interface ISettingsManager
    {
        bool Load();
        bool Save();
        Settings Settings { get; }
    }
}
