/*
 * Builds a ModelOptions either fresh or from a JSON file, then fills the parts that JSON does not
 * carry. Loading falls back to defaults when the file is absent, unreadable, or deserializes to
 * null. After loading, recent paths to directories that no longer exist are dropped. Every result
 * then goes through Update, which adds the two built-in data formats when the table is empty and
 * gives each profile a unit.
 */
using System;
using System.Globalization;
using System.IO;
using System.Text.Json;
using LORDATIX.Units;

namespace ZaldaTix.Clarity.Model.Options
{
    public class ModelOptionsFactory : IModelSettingsFactory
    {
        private DataFormatFactory DataFormatFactory { get; }

        public ModelOptionsFactory(DataFormatFactory dataFormatFactory)
        {
            DataFormatFactory = dataFormatFactory;
        }

        public ModelOptions Create()
        {
            ModelOptions settings = new ModelOptions();

            CreateDataFormats(settings);
            // Update calls CreateDataFormats again, but that second call does nothing because the
            // table is no longer empty.
            Update(settings);

            return settings;
        }

        public ModelOptions Create(string path)
        {
            ModelOptions settings = null;
            if (File.Exists(path))
            {
                try
                {
                    using var stream = File.OpenRead(path);
                    settings = JsonSerializer.Deserialize<ModelOptions>(stream);
                }
                catch { }
            }

            if (settings == null)
            {
                return Create();
            }

            // Only loaded settings are cleaned; fresh settings start with an empty recent list.
            CleanRecentPaths(settings);
            Update(settings);
            return settings;
        }

        private void Update(ModelOptions settings)
        {
            CreateDataFormats(settings);
            UpdateScales(settings);
        }

        private void CreateDataFormats(ModelOptions settings)
        {
            // The table is built only when it is empty, which is always true right after loading
            // because the table is not part of the JSON.
            if (settings.DataFormats.Count == 0)
            {
                // Add metric data format
                DataFormatSpec spec = DataFormatFactory.CreateSpec(true);
                // The keys are the same on every load, so a SelectedDataFormatKey read from the
                // file still names its format.
                var metricKey = "Metric";
                settings.DataFormats.Add(metricKey, spec);

                // Add English data format
                spec = DataFormatFactory.CreateSpec(false);
                var uscsKey = "USCS";
                settings.DataFormats.Add(uscsKey, spec);

                // Without a saved selection, the current region decides between metric and USCS.
                if (!settings.DataFormats.ContainsKey(settings.SelectedDataFormatKey ?? ""))
                {
                    settings.SelectedDataFormatKey = RegionInfo.CurrentRegion.IsMetric ? metricKey : uscsKey;
                }
            }

        }
        
        private static void CleanRecentPaths(ModelOptions settings)
        {
            // Remove paths to missing directories from recent paths
            for (int i = settings.RecentPaths.Count - 1; i >= 0; i--)
            {
                if (!Directory.Exists(settings.RecentPaths[i].Path))
                {
                    settings.RecentPaths.RemoveAt(i);
                }
            }
        }

        private static void UpdateScales(ModelOptions settings)
        {
            // A profile whose unit is None gets millimeters, so scales and distance calculators
            // built from it have a unit to convert from.
            if (settings.LongitudinalProfile.PositionUnit == UnitId.None)
            {
                settings.LongitudinalProfile.PositionUnit = UnitId.Millimeters;
            }

            if (settings.TransverseProfile.PositionUnit == UnitId.None)
            {
                settings.TransverseProfile.PositionUnit = UnitId.Millimeters;
            }
        }

    }
}
