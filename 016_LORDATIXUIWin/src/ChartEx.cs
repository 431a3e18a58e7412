/*
 * Extends a C1Chart so that a ChartTemplate supplies the plot background, the fonts and a fixed
 * pool of line styles for new series. Initialize sets the base look and, when a template is
 * present, builds the SortedStackInt32 that AddSeriesWithStyle and RemoveSeriesWithStyle use to
 * hand out and take back style indexes by series key; ClearData rebuilds that pool.
 * SuspendPainting and ResumePainting must be paired, because they share one stack of saved Repaint
 * values. Resizing re-runs ArrangeElements, and static helpers format and round axes and line up
 * the X axes of two charts.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing;
using System.Drawing.Imaging;
using System.Windows.Forms;
using C1.Win.C1Chart;
using LORDATIX.Collections;

namespace LORDATIX.UI.Win
{
   [LicenseProvider(typeof(LicenseProvider))]
   public class ChartEx : C1Chart
   {
      #region Public Properties

      /// <summary>
      /// A non-null value restyles the plot background, axis fonts and legend at once, while null
      /// only clears the field and leaves the current look. The setter does not rebuild the
      /// line-style pool; only Initialize and ClearData do that.
      /// </summary>
      public ChartTemplate ChartTemplate
      {
         get { return moChartTemplate; }
         set
         {
            moChartTemplate = value;
            if (moChartTemplate != null)
            {
               SuspendPainting();
               BackColor = Color.White;
               ChartArea.PlotArea.BackColor = moChartTemplate.BackgroundColor;
               ChartArea.PlotArea.HatchStyle = HatchStyleEnum.None;
               ChartArea.AxisX.Font = moChartTemplate.AxisFont;
               ChartArea.AxisY.Font = moChartTemplate.AxisFont;
               Legend.Style.BackColor = moChartTemplate.BackgroundColor;
               Legend.Style.Font = moChartTemplate.LegendFont;
               ResumePainting();
            }
         }
      }

      #endregion

      #region Public Methods

      /// <summary>
      /// Every client-size change re-lays out the legend and the plot area.
      /// </summary>
      public ChartEx()
      {
         ClientSizeChanged += ChartEx_ClientSizeChanged;
      }

      /// <summary>
      /// A new GUID string serves as the key, so this series cannot collide with another key.
      /// </summary>
      public ChartDataSeries AddSeriesWithStyle()
      {
         return AddSeriesWithStyle(Guid.NewGuid().ToString());
      }

      /// <summary>
      /// Needs ChartTemplate set and the pool built first. The count is read after the new series
      /// is added, so with three template styles the first three series take pooled styles and a
      /// fourth is drawn black, solid, thickness 1.
      /// </summary>
      public ChartDataSeries AddSeriesWithStyle(string asKey)
      {
         ChartDataSeriesCollection loCollection = ChartGroups.Group0.ChartData.SeriesList;
         ChartDataSeries loSeries =  loCollection.AddNewSeries();
         C1.Win.C1Chart.ChartLineStyle loLineStyle;
         if (loCollection.Count <= ChartTemplate.LineStyles.Count)
         {
            int liLineIndex = moChartLineStyles.AddItem(asKey);
            loLineStyle = new C1.Win.C1Chart.ChartLineStyle();
            loLineStyle.Color = ChartTemplate.LineStyles[liLineIndex].Color;
            // The pattern is carried across by its numeric value from eChartLinePattern to
            // LinePatternEnum.
            loLineStyle.Pattern = (LinePatternEnum)ChartTemplate.LineStyles[liLineIndex].Pattern;
            loLineStyle.Thickness = ChartTemplate.LineStyles[liLineIndex].Thickness;
         }
         else
         {
            loLineStyle = new C1.Win.C1Chart.ChartLineStyle();
            loLineStyle.Color = Color.Black;
            loLineStyle.Pattern = LinePatternEnum.Solid;
            loLineStyle.Thickness = 1;
         }
         loSeries.LineStyle = loLineStyle;
         // EveryNth with a filter of 1 keeps every point, and with no symbols the series shows as
         // a bare line.
         loSeries.PlotFilterMethod = PlotFilterMethodEnum.EveryNth;
         loSeries.PlotFilter = 1;
         loSeries.SymbolStyle.Shape = SymbolShapeEnum.None;
         // RemoveSeriesWithStyle finds the series again by this key.
         loSeries.Tag = asKey;
         return loSeries;
      }

      /// <summary>
      /// Removes only the first series whose Tag equals the key and returns its style index to the
      /// pool for reuse. Returning right after Remove stops the foreach from continuing over the
      /// changed list. An unknown key changes nothing.
      /// </summary>
      public void RemoveSeriesWithStyle(string asKey)
      {
         foreach (ChartDataSeries loSeries in ChartGroups.Group0.ChartData.SeriesList)
         {
            if (((string)loSeries.Tag) == asKey)
            {
               ChartGroups.Group0.ChartData.SeriesList.Remove(loSeries);
               moChartLineStyles.RemoveItem(asKey);
               return;
            }
         }
      }

      /// <summary>
      /// Empties both chart groups, the labels and the alarm zones, hides the legend, returns the
      /// axes to automatic limits and detaches DataSource. With a template set, the pool is
      /// recreated at the template's style count and earlier assignments are dropped.
      /// </summary>
      public void ClearData()
      {
         Legend.Visible = false;
         ChartLabels.LabelsCollection.Clear();
         ChartArea.PlotArea.AlarmZones.Clear();

         ChartGroups.Group0.ChartData.SeriesList.Clear();
         ChartGroups.Group0.ChartData.TrendsList.Clear();
         if (moChartTemplate != null) moChartLineStyles = new SortedStackInt32(moChartTemplate.LineStyles.Count);

         ChartGroups.Group1.ChartData.SeriesList.Clear();
         ChartGroups.Group1.ChartData.TrendsList.Clear();

         ChartArea.AxisX.AutoMin = true;
         ChartArea.AxisX.AutoMax = true;
         ChartArea.AxisY.AutoMin = true;
         ChartArea.AxisY.AutoMax = true;

         DataSource = null;
      }

      /// <summary>
      /// Any id other than X, Y or Y2 leaves the axis null, and the static overload then throws
      /// ArgumentNullException.
      /// </summary>
      public void FormatAxisAnnotation(AxisIdEnum aiAxisID)
      {
         Axis loAxis = null;
         switch (aiAxisID)
         {
         case AxisIdEnum.X:
            loAxis = ChartArea.AxisX;
            break;
         case AxisIdEnum.Y:
            loAxis = ChartArea.AxisY;
            break;
         case AxisIdEnum.Y2:
            loAxis = ChartArea.AxisY2;
            break;
         }
         FormatAxisAnnotation(loAxis);
      }

      /// <summary>
      /// The axis's major unit stands in for the data range.
      /// </summary>
      public static void FormatAxisAnnotation(Axis aoAxis)
      {
         if (aoAxis == null) throw new ArgumentNullException(nameof(aoAxis));
         FormatAxisAnnotation(aoAxis, aoAxis.UnitMajor);
      }

      /// <summary>
      /// Each power of ten below 1 adds one decimal place, up to five. For example, 0.05 gives
      /// "#,0.00", 0.5 gives "#,0.0" and 2.5 gives "#,0". Zero and negative values fall into the
      /// five-place case.
      /// </summary>
      public static void FormatAxisAnnotation(Axis aoAxis, double afDataRange)
      {
         if (aoAxis == null) throw new ArgumentNullException(nameof(aoAxis));
         aoAxis.AnnoFormat = FormatEnum.General;
         if (afDataRange < 0.0001)
         {
            aoAxis.AnnoFormatString = "#,0.00000";
         }
         else if (afDataRange < 0.001)
         {
            aoAxis.AnnoFormatString = "#,0.0000";
         }
         else if (afDataRange < 0.01)
         {
            aoAxis.AnnoFormatString = "#,0.000";
         }
         else if (afDataRange < 0.1)
         {
            aoAxis.AnnoFormatString = "#,0.00";
         }
         else if (afDataRange < 1)
         {
            aoAxis.AnnoFormatString = "#,0.0";
         }
         else
         {
            aoAxis.AnnoFormatString = "#,0";
         }
      }

      /// <summary>
      /// Saves Repaint before turning it off, so nested pairs unwind in order: an outer call saves
      /// true, an inner one saves false, and the resumes restore false and then true.
      /// ResumePainting with nothing saved pops an empty Stack and throws
      /// InvalidOperationException.
      /// </summary>
      public void SuspendPainting()
      {
         AllowPainting.Push(Repaint);
         Repaint = false;
      }

      public void ResumePainting()
      {
         Repaint = AllowPainting.Pop();
      }

      /// <summary>
      /// Lays out the control, then renders an image that is disposed at once; only the side
      /// effects of rendering matter, and any exception from it is swallowed. ArrangeElements calls
      /// this before it reads legend and chart-area positions.
      /// </summary>
      public void UpdateImage()
      {
         PerformLayout();
         try
         {
            using (Image loImage = GetImage())
            {
            }
         }
         catch
         {
         }
      }

      public void SaveImageToFile(string asFile, ImageFormat aiFormat)
      {
         using (Image loImage = GetImage(aiFormat))
         {
            // Nothing is written when GetImage returns null.
            if (loImage == null) return;
            loImage.Save(asFile);
         }
      }

      public void SetSize(float afWidthInches, float afHeightInches)
      {
         using (Graphics loGraphics = CreateGraphics())
         {
            // Inches become pixels through the current DPI, with the fraction truncated: 4.5
            // inches at 96 DPI gives 432.
            Size = new Size((int)(afWidthInches * loGraphics.DpiX), (int)(afHeightInches * loGraphics.DpiY));
         }
      }

      /// <summary>
      /// Resets the chart to a base look: chart area at y 25 with no margins, auto-ranged numeric X
      /// and Y axes with 11-point fonts and grey major grid lines, a hidden Y2 axis fixed at 0 to
      /// 1, and a horizontal legend at the top.
      /// </summary>
      public void Initialize()
      {
         BackColor = Color.White;
         ChartArea.LocationDefault = new Point(-1, 25);
         ChartArea.Margins.SetMargins(0, 0, 0, 0);
         ChartArea.PlotArea.Boxed = true;
         ChartArea.Style.Border.BorderStyle = BorderStyleEnum.Solid;
         Legend.Style.BackColor = Color.White;
         Style.Border.BorderStyle = BorderStyleEnum.Solid;

         Axis loXAxis = ChartArea.AxisX;
         loXAxis.AnnoFormat = FormatEnum.Numeric;
         loXAxis.AutoMajor = true;
         loXAxis.AutoMax = true;
         loXAxis.AutoMin = true;
         loXAxis.Font = new Font(loXAxis.Font.FontFamily, 11);
         loXAxis.ForeColor = Color.Black;
         loXAxis.GridMajor.AutoSpace = true;
         loXAxis.GridMajor.Color = Color.Gainsboro;
         loXAxis.GridMajor.Pattern = LinePatternEnum.Solid;
         loXAxis.GridMajor.Visible = true;
         loXAxis.GridMinor.Pattern = LinePatternEnum.Solid;
         loXAxis.GridMinor.Visible = false;
         loXAxis.OnTop = false;
         loXAxis.Thickness = 1;
         loXAxis.TickMinor = TickMarksEnum.None;

         Axis loYAxis = ChartArea.AxisY;
         loYAxis.AnnoFormat = FormatEnum.Numeric;
         loYAxis.AutoMajor = true;
         loYAxis.AutoMax = true;
         loYAxis.AutoMin = true;
         loYAxis.Font = new Font(loYAxis.Font.FontFamily, 11);
         loYAxis.ForeColor = Color.Black;
         loYAxis.GridMajor.AutoSpace = true;
         loYAxis.GridMajor.Color = Color.Gainsboro;
         loYAxis.GridMajor.Pattern = LinePatternEnum.Solid;
         loYAxis.GridMajor.Visible = true;
         loYAxis.GridMinor.Pattern = LinePatternEnum.Solid;
         loYAxis.GridMinor.Visible = false;
         loYAxis.OnTop = false;
         loYAxis.Reversed = false;
         loYAxis.Thickness = 1;
         loYAxis.TickMinor = TickMarksEnum.None;

         Axis loY2Axis = ChartArea.AxisY2;
         loY2Axis.Min = 0;
         loY2Axis.Max = 1;
         loY2Axis.Visible = false;

         Legend.Compass = CompassEnum.North;
         Legend.Orientation = LegendOrientationEnum.Horizontal;
         Legend.Style.Border.BorderStyle = BorderStyleEnum.Raised;

         // Without a template the pool keeps whatever it held before, possibly null, so a template
         // must be applied before AddSeriesWithStyle.
         if (moChartTemplate != null)
         {
            ChartArea.PlotArea.BackColor = moChartTemplate.BackgroundColor;
            ChartArea.AxisX.Font = moChartTemplate.AxisFont;
            ChartArea.AxisY.Font = moChartTemplate.AxisFont;
            Legend.Style.BackColor = moChartTemplate.BackgroundColor;
            Legend.Style.Font = moChartTemplate.LegendFont;
            moChartLineStyles = new SortedStackInt32(moChartTemplate.LineStyles.Count);
         }
      }

      /// <summary>
      /// ClearData runs while the old template is still stored, so its pool rebuild uses the old
      /// style count. Initialize then rebuilds the pool from the new template.
      /// </summary>
      public void Initialize(bool abClearData, ChartTemplate aoTemplate)
      {
         if (abClearData) ClearData();
         moChartTemplate = aoTemplate;
         Initialize();
      }

      #endregion

      #region Protected Methods

      /// <summary>
      /// Arrow keys count as input keys, so they reach the chart instead of moving focus away.
      /// </summary>
      protected override bool IsInputKey(Keys keyData)
      {
         bool lbReturn;
         switch (keyData)
         {
         case Keys.Left:
         case Keys.Up:
         case Keys.Right:
         case Keys.Down:
            lbReturn = true;
            break;
         default:
            lbReturn = base.IsInputKey(keyData);
            break;
         }
         return lbReturn;
      }

      #endregion

      #region Private Methods

      /// <summary>
      /// Renders first when series exist, so that the sizes read here are current. With Height 400
      /// and a visible legend 30 high, the legend goes to y 360, and a chart area starting at y 25
      /// gets height 360 - 25 - 5 = 330. Without a legend, the chart area ends 5 pixels above the
      /// bottom.
      /// </summary>
      public virtual void ArrangeElements()
      {
         if (ChartGroups.Group0.ChartData.SeriesList.Count != 0) UpdateImage();
         if (Legend.Visible)
         {
            Legend.Location = new Point(-1, Height - Legend.Size.Height - 10);
            ChartArea.Size = new Size(-1, Legend.Location.Y - ChartArea.Location.Y - 5);
         }
         else
         {
            ChartArea.Size = new Size(-1, Height - ChartArea.Location.Y - 5);
         }
      }

      private void ChartEx_DoubleClick(object sender, EventArgs e)
      {
         ShowProperties();
      }

      private void ChartEx_ClientSizeChanged(object sender, EventArgs e)
      {
         ArrangeElements();
      }

      /// <summary>
      /// Truncates each limit toward zero in major units, then moves it out by one full unit. With
      /// UnitMajor 10, Min 23 becomes 10, Min -23 becomes -30, and Max 87 or Max 80 becomes 90.
      /// </summary>
      public static void SetAxisRange(Axis aoAxis)
      {
         if (aoAxis == null) throw new ArgumentNullException(nameof(aoAxis));
         aoAxis.Min = aoAxis.UnitMajor * (Math.Truncate(aoAxis.Min / aoAxis.UnitMajor) - 1);
         aoAxis.Max = aoAxis.UnitMajor * (Math.Truncate(aoAxis.Max / aoAxis.UnitMajor) + 1);
      }

      /// <summary>
      /// Snaps Min up and Max down to multiples of UnitMajor, then moves each out by at most one
      /// unit if the data would fall outside. Min is clamped to 0 when it went negative for
      /// non-negative data. Example with UnitMajor 5: axis Min 3 with data minimum 3 gives 5, then
      /// 0; Max 22 with data maximum 22 gives 20, then 25.
      /// </summary>
      public static void SetAxisRange(Axis aoAxis, double afDataMin, double afDataMax)
      {
         if (aoAxis == null) throw new ArgumentNullException(nameof(aoAxis));
         double lfAxisMin = aoAxis.UnitMajor * Math.Ceiling(aoAxis.Min / aoAxis.UnitMajor);
         if (lfAxisMin > afDataMin) lfAxisMin -= aoAxis.UnitMajor;
         if (lfAxisMin < 0 && afDataMin >= 0) lfAxisMin = 0;
         aoAxis.Min = lfAxisMin;

         double lfAxisMax = aoAxis.UnitMajor * Math.Floor(aoAxis.Max / aoAxis.UnitMajor);
         if (lfAxisMax < afDataMax) lfAxisMax += aoAxis.UnitMajor;
         aoAxis.Max = lfAxisMax;
      }

      /// <summary>
      /// Makes both X axes span the same horizontal pixels by adding margin to whichever chart's
      /// axis starts further left or ends further right. Margins are zeroed first, and DoEvents
      /// lets both charts re-lay out before their axis rectangles are measured.
      /// </summary>
      public static void SyncXMargins(C1Chart aoChart1, C1Chart aoChart2)
      {
         if (aoChart1 == null) throw new ArgumentNullException(nameof(aoChart1));
         if (aoChart2 == null) throw new ArgumentNullException(nameof(aoChart2));
         aoChart1.ChartArea.Margins.SetMargins(0, 0, 0, 0);
         aoChart2.ChartArea.Margins.SetMargins(0, 0, 0, 0);
         Application.DoEvents();

         Rectangle loRect1 = aoChart1.ChartArea.AxisX.GetAxisRect();
         Rectangle loRect2 = aoChart2.ChartArea.AxisX.GetAxisRect();

         // Left edges of 60 and 45 give 15, so the second chart's left margin grows by 15. A
         // negative difference grows the first chart's margin instead.
         int liDiff = loRect1.Left - loRect2.Left;
         if (liDiff > 0)
         {
            aoChart2.ChartArea.Margins.Left += liDiff;
         }
         else if (liDiff < 0)
         {
            aoChart1.ChartArea.Margins.Left -= liDiff;
         }
         loRect2.X += liDiff;
         loRect2.Width -= liDiff;

         // A positive right difference means the first chart's axis reaches further right, so its
         // right margin grows.
         liDiff = loRect1.Right - loRect2.Right;
         if (liDiff > 0)
         {
            aoChart1.ChartArea.Margins.Right += liDiff;
         }
         else if (liDiff < 0)
         {
            aoChart2.ChartArea.Margins.Right -= liDiff;
         }
      }

      #endregion

      #region Private Fields

      /// <summary>
      /// Free line-style indexes keyed by series. This is null until Initialize or ClearData runs
      /// with a template.
      /// </summary>
      private SortedStackInt32 moChartLineStyles;

      private ChartTemplate moChartTemplate;

      /// <summary>
      /// Repaint values saved by SuspendPainting, restored in reverse order by ResumePainting.
      /// </summary>
      private readonly Stack<bool> AllowPainting = new Stack<bool>();

      #endregion
   }
}
