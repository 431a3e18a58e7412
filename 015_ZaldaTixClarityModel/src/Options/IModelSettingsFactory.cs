/*
 * Creates model options, either with defaults or loaded from a file path.
 */
namespace ZaldaTix.Clarity.Model.Options
{
    public interface IModelSettingsFactory
    {
        ModelOptions Create();

        ModelOptions Create(string path);
    }
}
