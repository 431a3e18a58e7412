/*
 * Creates view settings either fresh with their defaults or from a JSON file.
 */
using System.IO;
using System.Text.Json;

namespace ZaldaTix.Clarity
{
    public class ViewSettingsFactory : IViewSettingsFactory
    {
        public ViewSettings Create()
        {
            return new ViewSettings();
        }

        public ViewSettings? Create(string path)
        {
            ViewSettings? viewSettings = null;
            // Returns null when the file is absent, and also when the JSON is the literal null.
            // Read and parse errors are not caught here.
            if (File.Exists(path))
            {
                using (FileStream settingsStream = File.OpenRead(path))
                {
                    viewSettings = JsonSerializer.Deserialize<ViewSettings>(settingsStream);
                }
            }
            return viewSettings;
        }
    }
}
