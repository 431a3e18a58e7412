/*
 * Holds a named chart look (plot background, axis and legend fonts and an ordered list of line
 * styles) and saves and loads it as XML through IXmlSerializable. ChartEx takes its colours, fonts
 * and styles from here, while DrawChart renders a preview chart with one line per style. ReadXml
 * expects the elements in the order WriteXml writes them, and it turns stored ARGB integers back
 * into named colours where one matches. Dispose releases both fonts.
 */
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Globalization;
using System.Xml;
using System.Xml.Schema;
using System.Xml.Serialization;
using C1.Win.C1Chart;

namespace LORDATIX.UI.Win
{
   [Serializable]
   public sealed class ChartTemplate : IXmlSerializable, IDisposable
   {

      public string Key { get; set; }

      public string Name { get; set; }

      public Color BackgroundColor { get; set; }

      public Font AxisFont { get; set; }

      public Font LegendFont { get; set; }

      /// <summary>
      /// The live list is returned, so changes made through it change the template; ChartEx picks
      /// styles from it by index.
      /// </summary>
      public List<ChartLineStyle> LineStyles { get { return moLineStyles; } }

      private bool disposedValue;

      private readonly List<ChartLineStyle> moLineStyles = new List<ChartLineStyle>();

      public void Dispose()
      {
         Dispose(true);
         GC.SuppressFinalize(this);
      }

      /// <summary>
      /// Disposes the two fonts only on the first call that comes through Dispose; later calls do
      /// nothing.
      /// </summary>
      private void Dispose(bool disposing)
      {
         if (!disposedValue)
         {
            if (disposing)
            {
               AxisFont?.Dispose();
               LegendFont?.Dispose();
            }
         }

         disposedValue = true;
      }

      #region Properties

      /// <summary>
      /// Static and shared by every template. It maps ARGB integers to the named colour found for
      /// them, and only hits are stored, so a value with no named match is rescanned on each
      /// lookup.
      /// </summary>
      private static Dictionary<int, Color> ColorCache { get; } = new Dictionary<int, Color>();

      #endregion

      #region Public Methods

      /// <summary>
      /// Appends a style; its position sets its index in ChartEx's pool and its height in
      /// DrawChart.
      /// </summary>
      public void AddLineStyle(Color aiColor, eChartLinePattern aiPattern, int aiThickness)
      {
         ChartLineStyle loStyle = new ChartLineStyle();
         loStyle.Color = aiColor;
         loStyle.Pattern = aiPattern;
         loStyle.Thickness = aiThickness;
         moLineStyles.Add(loStyle);
      }

      /// <summary>
      /// Turns the chart into a preview: X runs 0 to 5 and Y runs 0 to one more than the style
      /// count, each style being a flat six-point series. Only the first series gets a legend
      /// entry, to show the legend font, so at least one style is needed.
      /// </summary>
      public void DrawChart(ChartEx aoChart)
      {
         if (aoChart == null) throw new ArgumentNullException(nameof(aoChart));
         aoChart.SuspendPainting();

         aoChart.BackColor = Color.White;
         aoChart.ChartArea.PlotArea.BackColor = Color.FromArgb(BackgroundColor.ToArgb());
         aoChart.ChartArea.Style.BackColor = Color.Transparent;

         aoChart.ChartArea.AxisX.Font = AxisFont;
         aoChart.ChartArea.AxisX.ForeColor = Color.Black;
         aoChart.ChartArea.AxisX.GridMajor.Visible = false;
         aoChart.ChartArea.AxisX.Min = 0;
         aoChart.ChartArea.AxisX.Max = 5;
         aoChart.ChartArea.AxisX.Text = "Axis X";
         aoChart.ChartArea.AxisX.Thickness = 1;

         aoChart.ChartArea.AxisY.Font = AxisFont;
         aoChart.ChartArea.AxisY.ForeColor = Color.Black;
         aoChart.ChartArea.AxisY.AnnoFormatString = "0";
         aoChart.ChartArea.AxisY.GridMajor.Visible = false;
         aoChart.ChartArea.AxisY.Min = 0;
         aoChart.ChartArea.AxisY.Max = moLineStyles.Count + 1;
         aoChart.ChartArea.AxisY.Text = "Axis Y";
         aoChart.ChartArea.AxisY.Thickness = 1;

         aoChart.Legend.Style.Font = LegendFont;

         aoChart.ChartArea.PlotArea.Boxed = true;

         ChartDataSeriesCollection loCollection = aoChart.ChartGroups.Group0.ChartData.SeriesList;
         loCollection.Clear();

         float[] lfData = new float[] { 0, 1, 2, 3, 4, 5 };
         foreach (ChartLineStyle loLineStyle in moLineStyles)
         {
            ChartDataSeries loSeries = loCollection.AddNewSeries();
            loSeries.LegendEntry = false;
            loSeries.PointData.Length = 6;
            // A false result from CopyDataIn is raised as InvalidOperationException.
            if (!loSeries.X.CopyDataIn(lfData)) 
               throw new InvalidOperationException();
            // loCollection.Count is the 1-based position of the series just added. With three
            // styles, Y ends at 4 and the series sit at heights 3, 2 and 1, so the first style is
            // drawn highest.
            for (int i = 0; i <= 5; i++)
               loSeries.Y[i] = 1 + moLineStyles.Count - loCollection.Count;
            loSeries.LineStyle.Color = loLineStyle.Color;
            loSeries.LineStyle.Pattern = (LinePatternEnum)loLineStyle.Pattern;
            loSeries.LineStyle.Thickness = loLineStyle.Thickness;
            loSeries.SymbolStyle.Shape = SymbolShapeEnum.None;
         }
         loCollection[0].Label = "Legend entry";
         loCollection[0].LegendEntry = true;

         aoChart.ResumePainting();
      }

      /// <summary>
      /// The integer is cast to FontStyle flags, so 3 means Bold and Italic together.
      /// </summary>
      public void SetAxisFont(string familyName, float emSize, int style)
      {
         FontStyle loStyle = (FontStyle)style;
         AxisFont = new Font(familyName, emSize, loStyle);
      }

      public void SetLegendFont(string familyName, float emSize, int style)
      {
         FontStyle loStyle = (FontStyle)style;
         LegendFont = new Font(familyName, emSize, loStyle);
      }

      /// <summary>
      /// Checks the cache first. On a miss, it scans KnownColor names for a non-system colour with
      /// the same ARGB value, takes the first match in enumeration order and caches it. When
      /// nothing matches, loColor is still empty and an unnamed colour built from the integer is
      /// returned.
      /// </summary>
      private static Color GetKnownColor(int aiRGB)
      {
         if (!ColorCache.TryGetValue(aiRGB, out Color loColor))
         {
            string[] laKnownColors = Enum.GetNames(typeof(KnownColor));
            foreach (string lsKnownColor in laKnownColors)
            {
               Color loKnown = Color.FromName(lsKnownColor);
               if (!loKnown.IsSystemColor && loKnown.ToArgb() == aiRGB)
               {
                  ColorCache.Add(aiRGB, loKnown);
                  loColor = loKnown;
                  break;
               }
            }
         }
         return loColor.IsEmpty ? Color.FromArgb(aiRGB) : loColor;
      }
      #endregion

      #region IXmlSerializable Members

      /// <summary>
      /// Always returns null
      /// </summary>
      /// <returns></returns>
      public XmlSchema GetSchema()
      {
         return null;
      }

      /// <summary>
      /// Initializes the object by reading its state from the argument XmlReader.
      /// </summary>
      /// <param name="reader">The reader from which data is read.</param>
      public void ReadXml(XmlReader reader)
      {
         // The first Read steps past the wrapper start element. Key, Name and BackgroundColor must
         // then follow in exactly that order.
         if (reader == null) throw new ArgumentNullException(nameof(reader));

         reader.Read();
         Key = reader.ReadElementContentAsString("Key", "");
         Name = reader.ReadElementContentAsString("Name", "");
         BackgroundColor = GetKnownColor(reader.ReadElementContentAsInt("BackgroundColor", ""));

         // Takes whichever of the Color, Pattern and Thickness attributes are present; missing
         // ones keep empty colour, pattern 0 and thickness 0. Styles are appended, so reading into
         // a template that already has styles keeps the old ones at the front.
         while (reader.IsStartElement("ChartLineStyle"))
         {
            ChartLineStyle loStyle = new ChartLineStyle();
            if (reader.MoveToAttribute("Color")) loStyle.Color = GetKnownColor(reader.ReadContentAsInt());
            if (reader.MoveToAttribute("Pattern")) loStyle.Pattern = (eChartLinePattern)reader.ReadContentAsInt();
            if (reader.MoveToAttribute("Thickness")) loStyle.Thickness = reader.ReadContentAsInt();
            moLineStyles.Add(loStyle);
            if (!reader.Read()) break;
         }

         // The reader is left on an attribute, so Read moves past the font element. A missing
         // element falls back to the message-box font.
         if (reader.IsStartElement("AxisFont"))
         {
            AxisFont = ReadFont(reader);
            reader.Read();
         }
         else
         {
            AxisFont = SystemFonts.MessageBoxFont;
         }

         if (reader.IsStartElement("LegendFont"))
         {
            LegendFont = ReadFont(reader);
            reader.Read();
         }
         else
         {
            LegendFont = SystemFonts.MessageBoxFont;
         }

         reader.ReadEndElement();
      }

      /// <summary>
      /// Starts from an empty family, the message-box font size and Regular style. A Size that
      /// cannot be parsed keeps that default size.
      /// </summary>
      private static Font ReadFont(XmlReader reader)
      {
         string lsFamily = "";
         float lfSize = SystemFonts.MessageBoxFont.Size;
         FontStyle loStyle = FontStyle.Regular;
         if (reader.MoveToAttribute("Family")) lsFamily = reader.ReadContentAsString();
         if (reader.MoveToAttribute("Size"))
         {
            try
            {
               lfSize = reader.ReadContentAsFloat();
            }
            catch
            {
               // Do nothing
            }
         }
         if (reader.MoveToAttribute("Style")) loStyle = (FontStyle)reader.ReadContentAsInt();
         return new Font(lsFamily, lfSize, loStyle);
      }

      /// <summary>
      /// Converts an object into its XML representation.
      /// </summary>
      /// <param name="writer">The writer to which the object is serialized.</param>
      public void WriteXml(XmlWriter writer)
      {
         // Writes only child elements; the caller writes the wrapper element that ReadXml later
         // steps over. Colours are stored as signed ARGB integers in invariant culture, and both
         // fonts must be non-null.
         if (writer == null) throw new ArgumentNullException(nameof(writer));

         writer.WriteElementString("Key", Key);
         writer.WriteElementString("Name", Name);
         writer.WriteElementString("BackgroundColor", BackgroundColor.ToArgb().ToString(CultureInfo.InvariantCulture));

         foreach (ChartLineStyle loStyle in moLineStyles)
         {
            writer.WriteStartElement("ChartLineStyle");
            writer.WriteAttributeString("Color", loStyle.Color.ToArgb().ToString(CultureInfo.InvariantCulture));
            writer.WriteAttributeString("Pattern", ((int)loStyle.Pattern).ToString(CultureInfo.InvariantCulture));
            writer.WriteAttributeString("Thickness", loStyle.Thickness.ToString(CultureInfo.InvariantCulture));
            writer.WriteEndElement();
         }

         writer.WriteStartElement("AxisFont");
         WriteFontAttributes(AxisFont, writer);
         writer.WriteEndElement();

         writer.WriteStartElement("LegendFont");
         WriteFontAttributes(LegendFont, writer);
         writer.WriteEndElement();
      }

      /// <summary>
      /// Size is written in the font's own unit, but ReadFont rebuilds it with the constructor that
      /// assumes points.
      /// </summary>
      public static void WriteFontAttributes(Font font, XmlWriter writer)
      {
         writer.WriteAttributeString("Family", font.FontFamily.Name);
         writer.WriteAttributeString("Size", font.Size.ToString(CultureInfo.InvariantCulture));
         writer.WriteAttributeString("Style", ((int)font.Style).ToString(CultureInfo.InvariantCulture));
      }

      #endregion
   }
}
