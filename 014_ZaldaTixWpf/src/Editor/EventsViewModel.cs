/*
 * Copies the data file's generic event markers to the clipboard as tab-separated rows, and imports
 * markers back from clipboard text. Copy writes location, latitude, longitude and name per marker,
 * with an optional header row. Paste treats the first line as headers, finds the columns by name,
 * snaps each row's location to the nearest point index of the location array, and adds the markers
 * to DataFile.EventMarkers. Whether mileposts or distance are used is decided by UnitInformation
 * in both directions. DataFile and UnitInformation must be set before either command runs; a paste
 * that adds markers records a history item with their count.
 */
using System;
using System.IO;
using System.Linq;
using System.Text;
using System.Windows;
using System.Windows.Input;
using CommunityToolkit.Mvvm.Input;
using ZaldaTix.Common;
using ZaldaTix.Languages;
using LORDATIX;
using LORDATIX.Collections;
using LORDATIX.Profiles;
using LORDATIX.Properties;

namespace ZaldaTix.Wpf.Editor;

public class EventsViewModel
{
    /// <summary>
    /// Source of the markers and of the Mileposts and Distance arrays that map locations to point
    /// indexes.
    /// </summary>
    public DataFile DataFile { get; set; }

    /// <summary>
    /// Chooses mileposts or distance and supplies the location column label for both copy and
    /// paste.
    /// </summary>
    public UnitInformation UnitInformation { get; set; }

    // Copy/paste

    public ICommand CopyEventsToClipboardCommand { get; }

    /// <summary>
    /// useHeaders is the command parameter. The header labels written here are ones the paste
    /// routine searches for, so text copied with headers can be pasted back.
    /// </summary>
    private void CopyEventsToClipboard(bool useHeaders)
    {
        StringBuilder sb = new StringBuilder();
        if (useHeaders)
        {
            sb.Append(UnitInformation.LocationText);
            sb.Append('\t');
            sb.Append(Strings.Latitude);
            sb.Append('\t');
            sb.Append(Strings.Longitude);
            sb.Append('\t');
            sb.Append(Strings.Name);
            sb.Append("\r\n");
        }

        // Only markers of type Generic are copied; the location is read from Mileposts or Distance
        // at the marker's point index.
        foreach (var e in DataFile.EventMarkers.Where(x => x.Type.GetValue() == eEventType.Generic))
        {
            if (UnitInformation.UsingMileposts)
            {
                sb.Append($"{DataFile.Mileposts.GetValue(e.PointIndex.GetValue())}");
            }
            else
            {
                sb.Append($"{DataFile.Distance.GetValue(e.PointIndex.GetValue())}");
            }

            sb.Append('\t');
            sb.Append($"{e.Latitude.GetValue()}");
            sb.Append('\t');
            sb.Append($"{e.Longitude.GetValue()}");
            sb.Append('\t');
            sb.Append(e.Text.GetValue());

            sb.Append("\r\n");
        }

        Clipboard.SetText(sb.ToString());
    }

    public ICommand PasteEventsFromClipboardCommand { get; }

    private void PasteEventsFromClipboard()
    {
        string text = Clipboard.GetText();
        // Empty clipboard text returns before any telemetry activity or history item is created.
        if (text.Length == 0)
        {
            return;
        }

        // The whole import runs inside one telemetry activity from the shared TelemetryUtils
        // instance.
        using (TelemetryUtils.Instrumentation.StartActivity("EventsViewModel.PasteEventsFromClipboard"))
        {
            AddEventsFromText(text);
        }
    }

    public EventsViewModel()
    {
        // The bool parameter passed to this command becomes the useHeaders flag.
        CopyEventsToClipboardCommand = new RelayCommand<bool>(CopyEventsToClipboard);

        PasteEventsFromClipboardCommand = new RelayCommand(PasteEventsFromClipboard);
    }

    /// <summary>
    /// Adds events from text.
    /// </summary>
    /// <param name="text">The text.</param>
    private void AddEventsFromText(string text)
    {
        // Captured before the try, so markers added before an exception are still counted in the
        // history message below.
        int priorCount = DataFile.EventMarkers.Count;
        try
        {
            char sep = '\0';
            int locationCol = -1;
            int nameCol = -1;
            // These starting values are replaced by FindIndex results, -1 when absent, whenever a
            // separator is found, and are only read inside that branch.
            int latitudeCol = int.MinValue;
            int longitudeCol = int.MinValue;

            // breaking on newline removes the carriage return character, too

            using (var r = new StringReader(text))
            {
                // The first line is always taken as the header row. A tab wins over a comma; if it
                // has neither, nothing is imported.
                string line = r.ReadLine();
                if (sep == '\0')
                {
                    if (line.Contains('\t'))
                    {
                        sep = '\t';
                    }
                    else if (line.Contains(','))
                    {
                        sep = ',';
                    }
                }

                string[] headers = null;
                if (sep != '\0')
                {
                    headers = line.Split(sep);

                    // Headers match by prefix, against either the English word or the localized
                    // label, ignoring case; FindIndex gives the first match or -1.
                    nameCol = Array.FindIndex(headers, x => x.StartsWith("name", StringComparison.OrdinalIgnoreCase)
                        || x.StartsWith(Strings.Name, StringComparison.CurrentCultureIgnoreCase));
                    latitudeCol = Array.FindIndex(headers, x => x.StartsWith("latitude", StringComparison.OrdinalIgnoreCase)
                        || x.StartsWith(Strings.Latitude, StringComparison.CurrentCultureIgnoreCase));
                    longitudeCol = Array.FindIndex(headers, x => x.StartsWith("longitude", StringComparison.OrdinalIgnoreCase)
                        || x.StartsWith(Strings.Longitude, StringComparison.CurrentCultureIgnoreCase));
                    // The location header is "milepost" or "distance" depending on unit mode, or
                    // the current LocationText, which is what the copy routine writes.
                    if (UnitInformation.UsingMileposts)
                    {
                        locationCol = Array.FindIndex(headers,
                            x => x.StartsWith("milepost", StringComparison.OrdinalIgnoreCase)
                                 || x.StartsWith(UnitInformation.LocationText, StringComparison.CurrentCultureIgnoreCase));
                    }
                    else
                    {
                        locationCol = Array.FindIndex(headers, x => x.StartsWith("distance", StringComparison.OrdinalIgnoreCase)
                            || x.StartsWith(UnitInformation.LocationText, StringComparison.CurrentCultureIgnoreCase));
                    }

                    // Location and name columns are required; latitude and longitude are optional.
                    if (locationCol != -1 && nameCol != -1)
                    {
                        // Notifications stay off during the bulk add and are turned back on after
                        // the last row.
                        DataFile.EventMarkers.AllowNotifications = false;

                        TGDoubleArray locationList;
                        if (UnitInformation.UsingMileposts)
                        {
                            locationList = DataFile.Mileposts;
                        }
                        else
                        {
                            locationList = DataFile.Distance;
                        }

                        while ((line = r.ReadLine()) != null)
                        {
                            var cols = line.Split(sep);
                            // A row is skipped when it has too few columns or its location does
                            // not parse. Example: headers "Milepost\tName" and row "12.5\tBridge"
                            // give a marker at the Mileposts index nearest 12.5 with text
                            // "Bridge".
                            if (cols.Length > locationCol && cols.Length > nameCol
                                && double.TryParse(cols[locationCol], out double location))
                            {
                                var marker = new EventMarker();
                                marker.PointIndex.SetValue(locationList.FindNearestIndex(location));
                                marker.Text.SetValue(cols[nameCol]);
                                marker.Type.SetValue(eEventType.Generic);

                                // A coordinate is set only when its column exists, the row reaches
                                // it and the value parses.
                                if (latitudeCol != -1 && latitudeCol < cols.Length)
                                {
                                    if (double.TryParse(cols[latitudeCol], out double value))
                                    {
                                        marker.Latitude.SetValue(value);
                                    }
                                }

                                if (longitudeCol != -1 && longitudeCol < cols.Length)
                                {
                                    if (double.TryParse(cols[longitudeCol], out double value))
                                    {
                                        marker.Longitude.SetValue(value);
                                    }
                                }

                                // If either coordinate column is missing or either coordinate
                                // reads zero, the marker takes the route coordinate at its point
                                // index, as long as that point is valid and nonzero.
                                if (latitudeCol == -1 || longitudeCol == -1 || marker.Latitude.GetValue() == 0 ||
                                    marker.Longitude.GetValue() == 0)
                                {
                                    PointD p = DataFile.CoordinateOnRoute(marker.PointIndex.GetValue());
                                    if (p.IsValid && p.IsNotZero)
                                    {
                                        marker.SetCoordinates(p.X, p.Y);
                                    }
                                }

                                DataFile.EventMarkers.Add(marker);
                            }
                        }

                        DataFile.EventMarkers.AllowNotifications = true;
                    }
                }
            }
        }
        catch (Exception x)
        {
            // Exceptions are recorded and not rethrown, so the history step below still runs.
            Instrumentation.AddException(x, typeof(EventsViewModel));
        }

        int eventCount = DataFile.EventMarkers.Count - priorCount;
        if (eventCount > 0)
        {
            // Only a positive net count of new markers is recorded.
            DataFile.AddHistoryItem($"{eventCount} events added.");
        }
    }
}
