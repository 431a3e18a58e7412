/*
 * Holds the user's settings for the viewer and is saved to JSON by System.Text.Json. The data
 * format table is not serialized; only the selected key is, and the factory rebuilds the table
 * after load. AddRecentPath keeps the recent list ordered with the most recent path first.
 */
using System.Collections.ObjectModel;
using System.Collections.Generic;
using System.Text.Json.Serialization;
using System.Drawing;
using System.Linq;
using System;

namespace ZaldaTix.Clarity.Model.Options
{
    public class ModelOptions
    {
        public bool AllowErrorReporting { get; set; }
        public bool AllowUsageReporting { get; set; }
        public bool HighlightInvalidPixels { get; set; }
        public int RecentPathsLimit { get; set; }
        /// <summary>
        /// Each RecentPath is created through its constructor, whose parameter names match its
        /// properties, which lets the serializer read it back.
        /// </summary>
        public Collection<RecentPath> RecentPaths { get; set; }

        [JsonConverter(typeof(ColorJsonConverter))]
        public Color InvalidPixelColor { get; set; }

        [JsonIgnore]
        public Dictionary<string, DataFormatSpec> DataFormats { get; set; }
        public string SelectedDataFormatKey { get; set; }

        [JsonIgnore]
        public DataFormatSpec SelectedDataFormat => DataFormats[SelectedDataFormatKey];

        public ScaleOptions LongitudinalProfile { get; set; }
        public ScaleOptions TransverseProfile { get; set; }
        public RuttingOptions Rutting { get; set; }

        public ModelOptions()
        {
            HighlightInvalidPixels = true;
            InvalidPixelColor = Color.Red;
            RecentPaths = new Collection<RecentPath>();
            RecentPathsLimit = 10;
            DataFormats = new Dictionary<string, DataFormatSpec>();
            SelectedDataFormatKey = "";
            LongitudinalProfile = new ScaleOptions();
            TransverseProfile = new ScaleOptions();
            Rutting = new RuttingOptions();
            AllowErrorReporting = true;
            AllowUsageReporting = true;
        }

        public void AddRecentPath(string path)
        {
            // Only a list exactly at the limit is trimmed, and it loses its last entry before the
            // lookup, even when the path is already present.
            if (RecentPaths.Count == RecentPathsLimit)
            {
                RecentPaths.RemoveAt(RecentPathsLimit - 1);
            }

            // Paths are compared without regard to case, so "C:\Data" and "c:\data" count as the
            // same entry.
            var item = RecentPaths.FirstOrDefault(item => string.Equals(path, item.Path, StringComparison.OrdinalIgnoreCase));
            if (item == null)
            {
                item = new RecentPath(path, DateTimeOffset.Now);
                RecentPaths.Insert(0, item);
            }
            else if (RecentPaths.IndexOf(item) > 0)
            {
                RecentPaths.Remove(item);
                RecentPaths.Insert(0, item);
            }
        }
    }
}
