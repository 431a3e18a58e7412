// Stand-in for the ComponentOne C1Chart control (C1.Win.C1Chart), written from the callers in this
// code base. It draws axes, grids, alarm zones, series, trend lines, labels and the legend with
// GDI+, on screen and into GetImage, and zooms and pans with the mouse.
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing;
using System.Drawing.Drawing2D;
using System.Drawing.Imaging;
using System.Globalization;
using System.Linq;
using System.Windows.Forms;

namespace C1.Win.C1Chart
{
   public class C1Chart : Control, ISupportInitialize
   {
      private bool mbRepaint = true;
      private Rectangle moRubberBand;
      private Action moDragAction;
      private Point moDragStart;
      private double[] mfDragRange;

      public C1Chart()
      {
         SetStyle(ControlStyles.AllPaintingInWmPaint | ControlStyles.UserPaint | ControlStyles.OptimizedDoubleBuffer | ControlStyles.ResizeRedraw, true);
         BackColor = Color.White;
         Reset();
      }

      public Area ChartArea { get; private set; }
      public ChartGroups ChartGroups { get; private set; }
      public Legend Legend { get; private set; }
      public ChartLabels ChartLabels { get; private set; }
      public Style Style { get; private set; }
      public Interaction Interaction { get; private set; }
      public object DataSource { get; set; }
      public string PropBag { get; set; }
      public bool UseDoubleBuffer { get; set; } = true;

      /// <summary>Setting it back to true redraws the chart on screen.</summary>
      public bool Repaint
      {
         get => mbRepaint;
         set
         {
            mbRepaint = value;
            if (value) Invalidate();
         }
      }

      public event TransformEventHandler Transform;

      protected override Size DefaultSize => new Size(400, 300);

      public void BeginInit() { }

      public void EndInit() { }

      public void BeginUpdate() => Repaint = false;

      public void EndUpdate() => Repaint = true;

      /// <summary>Brings every part back to its first state: no series, labels, zones or legend.</summary>
      public void Reset()
      {
         ChartArea = new Area(this);
         ChartGroups = new ChartGroups(this);
         Legend = new Legend();
         ChartLabels = new ChartLabels();
         Style = new Style();
         Interaction = new Interaction();
         DataSource = null;
         Invalidate();
      }

      public void ShowProperties()
      {
         using (Form loForm = new Form { Text = Name, Size = new Size(400, 500) })
         {
            loForm.Controls.Add(new PropertyGrid { Dock = DockStyle.Fill, SelectedObject = this });
            loForm.ShowDialog(this);
         }
      }

      public Image GetImage() => GetImage(ImageFormat.Png, ClientSize);

      public Image GetImage(ImageFormat format) => GetImage(format, ClientSize);

      /// <summary>Draws the whole chart into a new bitmap of the given size.</summary>
      public Image GetImage(ImageFormat format, Size size)
      {
         Bitmap loImage = new Bitmap(Math.Max(1, size.Width), Math.Max(1, size.Height));
         using (Graphics g = Graphics.FromImage(loImage))
         {
            loImage.SetResolution(g.DpiX, g.DpiY);
            Draw(g, new Rectangle(Point.Empty, loImage.Size));
         }
         return loImage;
      }

      /// <summary>Puts the chart's image on the clipboard, which keeps it (Mono reads it only when asked).</summary>
      public void SaveImage(ImageFormat format)
      {
         Clipboard.SetImage(GetImage(format));
      }

      public void Draw(Graphics g, Rectangle bounds)
      {
         GraphicsState loState = g.Save();
         g.SmoothingMode = SmoothingMode.AntiAlias;
         g.TextRenderingHint = System.Drawing.Text.TextRenderingHint.AntiAlias;
         DoLayout(bounds, g);
         Render(g, bounds);
         g.Restore(loState);
      }

      public ChartRegionEnum ChartRegionFromCoord(int x, int y)
      {
         int liLabel = -1;
         if (ChartLabels.LabelFromCoord(x, y, ref liLabel)) return ChartRegionEnum.Labels;
         if (Legend.Visible && Legend.Bounds.Contains(x, y)) return ChartRegionEnum.Legend;
         if (ChartArea.PlotArea.Bounds.Contains(x, y)) return ChartRegionEnum.PlotArea;
         if (ChartArea.Bounds.Contains(x, y)) return ChartRegionEnum.ChartArea;
         return ClientRectangle.Contains(x, y) ? ChartRegionEnum.Chart : ChartRegionEnum.Outside;
      }

      protected override void OnPaint(PaintEventArgs e)
      {
         Draw(e.Graphics, ClientRectangle);
         if (!moRubberBand.IsEmpty)
            using (Pen loPen = new Pen(Color.Gray) { DashStyle = DashStyle.Dash }) e.Graphics.DrawRectangle(loPen, moRubberBand);
      }

      #region Mouse zoom and pan

      protected override void OnMouseDown(MouseEventArgs e)
      {
         base.OnMouseDown(e);
         if (!Interaction.Enabled || !ChartArea.PlotArea.Bounds.Contains(e.Location)) return;
         foreach (Action loAction in Interaction.Actions)
         {
            if (loAction.MouseButton == e.Button && loAction.Modifier == ModifierKeys && (loAction.Name == "Zoom" || loAction.Name == "Translate"))
            {
               moDragAction = loAction;
               moDragStart = e.Location;
               mfDragRange = new[] { ChartArea.AxisX.Min, ChartArea.AxisX.Max, ChartArea.AxisY.Min, ChartArea.AxisY.Max };
               return;
            }
         }
      }

      protected override void OnMouseMove(MouseEventArgs e)
      {
         if (moDragAction?.Name == "Zoom")
         {
            moRubberBand = Rectangle.FromLTRB(Math.Min(e.X, moDragStart.X), Math.Min(e.Y, moDragStart.Y), Math.Max(e.X, moDragStart.X), Math.Max(e.Y, moDragStart.Y));
            moRubberBand.Intersect(ChartArea.PlotArea.Bounds);
            Invalidate();
         }
         else if (moDragAction?.Name == "Translate")
         {
            double x0 = 0, y0 = 0, x1 = 0, y1 = 0;
            CoordToData(ChartGroups.Group0, moDragStart.X, moDragStart.Y, ref x0, ref y0);
            CoordToData(ChartGroups.Group0, e.X, e.Y, ref x1, ref y1);
            RaiseTransform(mfDragRange[0] + x0 - x1, mfDragRange[1] + x0 - x1, mfDragRange[2] + y0 - y1, mfDragRange[3] + y0 - y1);
         }
         base.OnMouseMove(e);
      }

      protected override void OnMouseUp(MouseEventArgs e)
      {
         if (moDragAction?.Name == "Zoom" && moRubberBand.Width > 3 && moRubberBand.Height > 3)
         {
            double x0 = 0, y0 = 0, x1 = 0, y1 = 0;
            CoordToData(ChartGroups.Group0, moRubberBand.Left, moRubberBand.Bottom, ref x0, ref y0);
            CoordToData(ChartGroups.Group0, moRubberBand.Right, moRubberBand.Top, ref x1, ref y1);
            RaiseTransform(Math.Min(x0, x1), Math.Max(x0, x1), Math.Min(y0, y1), Math.Max(y0, y1));
         }
         moDragAction = null;
         moRubberBand = Rectangle.Empty;
         Invalidate();
         base.OnMouseUp(e);
      }

      private void RaiseTransform(double minX, double maxX, double minY, double maxY)
      {
         TransformEventArgs loArgs = new TransformEventArgs { MinX = minX, MaxX = maxX, MinY = minY, MaxY = maxY };
         Transform?.Invoke(this, loArgs);
         if (loArgs.Cancel) return;
         ChartArea.AxisX.SetMinMax(loArgs.MinX, loArgs.MaxX);
         ChartArea.AxisY.SetMinMax(loArgs.MinY, loArgs.MaxY);
      }

      #endregion

      #region Coordinates

      private Rectangle Plot => ChartArea.PlotArea.Bounds;

      private bool IsVertical(Axis axis) => (axis == ChartArea.AxisX) == ChartArea.Inverted;

      private Axis YAxisOf(int groupIndex) => groupIndex == 0 ? ChartArea.AxisY : ChartArea.AxisY2;

      private static double Fraction(Axis axis, double value)
      {
         double t = axis.IsLogarithmic
            ? (Math.Log10(value) - Math.Log10(axis.Min)) / (Math.Log10(axis.Max) - Math.Log10(axis.Min))
            : (value - axis.Min) / (axis.Max - axis.Min);
         return axis.Reversed ? 1 - t : t;
      }

      private float ToPixel(Axis axis, double value)
      {
         double t = Math.Max(-1000, Math.Min(1000, Fraction(axis, value)));
         return (float)(IsVertical(axis) ? Plot.Bottom - t * Plot.Height : Plot.Left + t * Plot.Width);
      }

      private double ToData(Axis axis, int pixel)
      {
         double t = IsVertical(axis) ? (Plot.Bottom - pixel) / (double)Plot.Height : (pixel - Plot.Left) / (double)Plot.Width;
         if (axis.Reversed) t = 1 - t;
         return axis.IsLogarithmic
            ? Math.Pow(10, Math.Log10(axis.Min) + t * (Math.Log10(axis.Max) - Math.Log10(axis.Min)))
            : axis.Min + t * (axis.Max - axis.Min);
      }

      internal PointF Map(int groupIndex, double x, double y)
      {
         float px = ToPixel(ChartArea.AxisX, x), py = ToPixel(YAxisOf(groupIndex), y);
         return ChartArea.Inverted ? new PointF(py, px) : new PointF(px, py);
      }

      internal bool CoordToData(ChartGroup group, int x, int y, ref double xd, ref double yd)
      {
         if (Plot.Width <= 0 || Plot.Height <= 0) return false;
         xd = ToData(ChartArea.AxisX, ChartArea.Inverted ? y : x);
         yd = ToData(YAxisOf(group.Index), ChartArea.Inverted ? x : y);
         return true;
      }

      #endregion

      #region Layout

      internal void DoLayout(Rectangle bounds, Graphics g = null)
      {
         bool lbOwnGraphics = g == null;
         if (lbOwnGraphics) g = CreateGraphics();
         try
         {
            LayoutLegend(bounds, g);
            Area loArea = ChartArea;
            Rectangle loLegend = Legend.Visible ? Legend.Bounds : Rectangle.Empty;
            int x = loArea.LocationDefault.X >= 0 ? bounds.X + loArea.LocationDefault.X : bounds.X;
            int y = loArea.LocationDefault.Y >= 0 ? bounds.Y + loArea.LocationDefault.Y
               : (Legend.Compass == CompassEnum.North && !loLegend.IsEmpty ? loLegend.Bottom : bounds.Y);
            int w = loArea.SizeDefault.Width >= 0 ? loArea.SizeDefault.Width
               : bounds.Right - x - (Legend.Compass == CompassEnum.East && !loLegend.IsEmpty ? loLegend.Width : 0);
            int h = loArea.SizeDefault.Height >= 0 ? loArea.SizeDefault.Height
               : bounds.Bottom - y - (Legend.Compass == CompassEnum.South && !loLegend.IsEmpty ? loLegend.Height : 0);
            loArea.Bounds = new Rectangle(x, y, Math.Max(w, 1), Math.Max(h, 1));

            Rectangle loInner = Rectangle.FromLTRB(loArea.Bounds.Left + loArea.Margins.Left, loArea.Bounds.Top + loArea.Margins.Top,
               loArea.Bounds.Right - loArea.Margins.Right, loArea.Bounds.Bottom - loArea.Margins.Bottom);
            ScaleAxis(ChartArea.AxisX, 0, true, loInner);
            ScaleAxis(ChartArea.AxisY, 0, false, loInner);
            ScaleAxis(ChartArea.AxisY2, 1, false, loInner);

            Axis loBottom = ChartArea.Inverted ? ChartArea.AxisY : ChartArea.AxisX;
            Axis loLeft = ChartArea.Inverted ? ChartArea.AxisX : ChartArea.AxisY;
            int liLeft = AxisDepth(loLeft, g, true), liBottom = AxisDepth(loBottom, g, false);
            int liRight = ChartArea.Inverted ? 0 : AxisDepth(ChartArea.AxisY2, g, true);
            int liHalf = loBottom.Visible ? (int)MeasureLabel(g, loBottom, loBottom.Max).Width / 2 + 2 : 2;
            int liTop = ChartArea.Inverted ? AxisDepth(ChartArea.AxisY2, g, false) : 0;
            int liTopPad = loLeft.Visible ? loLeft.Font.Height / 2 + 2 : 2;
            ChartArea.PlotArea.Bounds = Rectangle.FromLTRB(loInner.Left + liLeft, loInner.Top + Math.Max(liTop, liTopPad),
               loInner.Right - Math.Max(liRight, liHalf), loInner.Bottom - liBottom);
            if (ChartArea.PlotArea.Bounds.Width < 1 || ChartArea.PlotArea.Bounds.Height < 1)
               ChartArea.PlotArea.Bounds = new Rectangle(loInner.Location, new Size(Math.Max(1, loInner.Width), Math.Max(1, loInner.Height)));

            Rectangle p = ChartArea.PlotArea.Bounds;
            loLeft.Bounds = new Rectangle(p.Left - liLeft, p.Top, liLeft, p.Height);
            loBottom.Bounds = new Rectangle(p.Left, p.Bottom, p.Width, liBottom);
            ChartArea.AxisY2.Bounds = ChartArea.Inverted ? new Rectangle(p.Left, p.Top - liTop, p.Width, liTop) : new Rectangle(p.Right, p.Top, liRight, p.Height);
         }
         finally
         {
            if (lbOwnGraphics) g.Dispose();
         }
      }

      /// <summary>Fills in the automatic Min, Max and UnitMajor of an axis from its groups' data.</summary>
      private void ScaleAxis(Axis axis, int groupIndex, bool isX, Rectangle space)
      {
         double lfMin = double.NaN, lfMax = double.NaN;
         foreach (ChartGroup loGroup in new[] { ChartGroups.Group0, ChartGroups.Group1 })
         {
            if (!isX && loGroup.Index != groupIndex) continue;
            ChartData loData = loGroup.ChartData;
            double lfLo = isX ? loData.MinX : loData.MinY, lfHi = isX ? loData.MaxX : loData.MaxY;
            if (!isX && loGroup.ChartType == Chart2DTypeEnum.Candle)
               foreach (ChartDataSeries s in loData.SeriesList)
                  foreach (double v in s.Y1.Data) if (!double.IsNaN(v)) lfLo = double.IsNaN(lfLo) ? v : Math.Min(lfLo, v);
            if (!double.IsNaN(lfLo)) lfMin = double.IsNaN(lfMin) ? lfLo : Math.Min(lfMin, lfLo);
            if (!double.IsNaN(lfHi)) lfMax = double.IsNaN(lfMax) ? lfHi : Math.Max(lfMax, lfHi);
         }
         if (groupIndex == 0 && !isX)
            foreach (AlarmZone z in ChartArea.PlotArea.AlarmZones)
               if (z.Visible && !double.IsNaN(lfMin)) { lfMin = Math.Min(lfMin, z.LowerExtent); lfMax = Math.Max(lfMax, z.UpperExtent); }
         if (double.IsNaN(lfMin)) { lfMin = 0; lfMax = 1; }
         if (!axis.AutoMin) lfMin = axis.Min;
         if (!axis.AutoMax) lfMax = axis.Max;

         if (axis.IsLogarithmic)
         {
            lfMin = lfMin > 0 ? Math.Pow(10, Math.Floor(Math.Log10(lfMin))) : 0.1;
            lfMax = lfMax > lfMin ? Math.Pow(10, Math.Ceiling(Math.Log10(lfMax))) : lfMin * 10;
            if (lfMax <= lfMin) lfMax = lfMin * 10;
            axis.SetAuto(lfMin, lfMax, 1);
            return;
         }
         if (lfMax <= lfMin)
         {
            double lfPad = lfMin == 0 ? 1 : Math.Abs(lfMin) * 0.1;
            if (axis.AutoMin) lfMin -= lfPad;
            if (axis.AutoMax || lfMax <= lfMin) lfMax = lfMin + 2 * lfPad;
         }
         bool lbVertical = IsVertical(axis);
         int liTicks = Math.Max(2, (lbVertical ? space.Height / 40 : space.Width / 80));
         // The automatic unit fits the axis' size; laid out again for the same span it is never finer
         // than the digits of its label format, so that a format chosen from the UnitMajor read after
         // one layout still names the ticks of the next.
         double lfUnit = axis.AutoMajor || axis.UnitMajor <= 0 ? NiceNumber((lfMax - lfMin) / liTicks) : axis.UnitMajor;
         if (axis.AutoMajor && lfMax - lfMin == axis.AutoMajorSpan) lfUnit = Math.Max(lfUnit, LabelStep(axis));
         axis.AutoMajorSpan = lfMax - lfMin;
         if (axis.AutoMin) lfMin = Math.Floor(lfMin / lfUnit + 1e-9) * lfUnit;
         if (axis.AutoMax) lfMax = Math.Ceiling(lfMax / lfUnit - 1e-9) * lfUnit;
         axis.SetAuto(lfMin, lfMax, lfUnit);
      }

      /// <summary>The smallest step that the axis' label format tells apart (0 for a format that shows any).</summary>
      private static double LabelStep(Axis axis)
      {
         string lsFormat = axis.AnnoFormatString ?? "";
         if (lsFormat.Length == 0 || axis.AnnoFormat == FormatEnum.NumericGeneral || axis.AnnoFormat == FormatEnum.DefaultNumber
            || lsFormat.IndexOfAny(new[] { 'e', 'E' }) >= 0 || lsFormat.IndexOfAny(new[] { '0', '#' }) < 0) return 0;
         int liPoint = lsFormat.IndexOf('.');
         int liDigits = liPoint < 0 ? 0 : lsFormat.Skip(liPoint + 1).TakeWhile(c => c == '0' || c == '#').Count();
         return Math.Pow(10, -liDigits);
      }

      private static double NiceNumber(double value)
      {
         if (value <= 0 || double.IsNaN(value) || double.IsInfinity(value)) return 1;
         double lfPower = Math.Pow(10, Math.Floor(Math.Log10(value)));
         double f = value / lfPower;
         return (f <= 1 ? 1 : f <= 2 ? 2 : f <= 5 ? 5 : 10) * lfPower;
      }

      private int AxisDepth(Axis axis, Graphics g, bool vertical)
      {
         if (!axis.Visible) return 0;
         int liTitle = string.IsNullOrEmpty(axis.Text) ? 0 : (int)g.MeasureString(axis.Text, axis.Font).Height + 4;
         if (!vertical) return axis.Font.Height + 6 + liTitle;
         float lfWidest = 0;
         foreach (double v in Ticks(axis)) lfWidest = Math.Max(lfWidest, MeasureLabel(g, axis, v).Width);
         return (int)lfWidest + 8 + liTitle;
      }

      private static SizeF MeasureLabel(Graphics g, Axis axis, double value) => g.MeasureString(FormatValue(axis, value), axis.Font);

      internal static IEnumerable<double> Ticks(Axis axis)
      {
         if (axis.IsLogarithmic)
         {
            if (axis.Min <= 0 || axis.Max <= 0) yield break;
            for (double n = Math.Ceiling(Math.Log10(axis.Min) - 1e-9); n <= Math.Log10(axis.Max) + 1e-9; n++) yield return Math.Pow(10, n);
            yield break;
         }
         double lfUnit = axis.UnitMajor;
         if (lfUnit <= 0 || (axis.Max - axis.Min) / lfUnit > 500) lfUnit = NiceNumber((axis.Max - axis.Min) / 10);
         for (double v = Math.Ceiling(axis.Min / lfUnit - 1e-9) * lfUnit; v <= axis.Max + lfUnit * 1e-9; v += lfUnit)
            yield return Math.Abs(v) < lfUnit * 1e-9 ? 0 : v;
      }

      private static string FormatValue(Axis axis, double value)
      {
         if (!string.IsNullOrEmpty(axis.AnnoFormatString) && axis.AnnoFormat != FormatEnum.NumericGeneral && axis.AnnoFormat != FormatEnum.DefaultNumber)
            return value.ToString(axis.AnnoFormatString, CultureInfo.CurrentCulture);
         if (axis.AnnoFormat == FormatEnum.NumericGeneral) return value.ToString("G", CultureInfo.CurrentCulture);
         double lfStep = axis.IsLogarithmic ? value : axis.UnitMajor;
         int liDigits = lfStep > 0 ? Math.Max(0, Math.Min(8, (int)Math.Ceiling(-Math.Log10(lfStep) - 1e-9))) : 2;
         return value.ToString("N" + liDigits.ToString(CultureInfo.InvariantCulture), CultureInfo.CurrentCulture);
      }

      private List<Tuple<string, ChartLineStyle, ChartSymbolStyle>> LegendEntries()
      {
         var loEntries = new List<Tuple<string, ChartLineStyle, ChartSymbolStyle>>();
         foreach (ChartGroup loGroup in new[] { ChartGroups.Group0, ChartGroups.Group1 })
         {
            foreach (ChartDataSeries s in loGroup.ChartData.SeriesList)
               if (s.LegendEntry && s.Display != SeriesDisplayEnum.Hide) loEntries.Add(Tuple.Create(s.Label, s.LineStyle, s.SymbolStyle));
            foreach (TrendLine t in loGroup.ChartData.TrendsList)
               if (t.LegendEntry) loEntries.Add(Tuple.Create(t.Text, t.LineStyle, (ChartSymbolStyle)null));
         }
         return loEntries;
      }

      private void LayoutLegend(Rectangle bounds, Graphics g)
      {
         Legend.Bounds = Rectangle.Empty;
         var loEntries = LegendEntries();
         if (!Legend.Visible || loEntries.Count == 0) return;
         Font loFont = Legend.Style.Font ?? Font;
         int liWidth = 0, liHeight = 0, liRow = 0, liRowHeight = 0;
         int liMax = Legend.Orientation == LegendOrientationEnum.Horizontal ? bounds.Width - 10 : int.MaxValue;
         foreach (var e in loEntries)
         {
            Size s = Size.Ceiling(g.MeasureString(e.Item1 ?? "", loFont));
            int liItem = s.Width + 30;
            if (Legend.Orientation == LegendOrientationEnum.Vertical || (liRow > 0 && liRow + liItem > liMax))
            {
               liHeight += liRowHeight;
               liRow = 0;
            }
            liRow += liItem;
            liRowHeight = s.Height + 4;
            liWidth = Math.Max(liWidth, liRow);
         }
         Size loSize = new Size(liWidth + 6, liHeight + liRowHeight + 6);
         Point loAt;
         if (Legend.LocationDefault.X >= 0 || Legend.LocationDefault.Y >= 0)
            loAt = new Point(Legend.LocationDefault.X >= 0 ? Legend.LocationDefault.X : (bounds.Width - loSize.Width) / 2, Math.Max(0, Legend.LocationDefault.Y));
         else if (Legend.Compass == CompassEnum.North) loAt = new Point((bounds.Width - loSize.Width) / 2, 2);
         else if (Legend.Compass == CompassEnum.South) loAt = new Point((bounds.Width - loSize.Width) / 2, bounds.Height - loSize.Height - 2);
         else if (Legend.Compass == CompassEnum.West) loAt = new Point(2, (bounds.Height - loSize.Height) / 2);
         else loAt = new Point(bounds.Width - loSize.Width - 2, (bounds.Height - loSize.Height) / 2);
         Legend.Bounds = new Rectangle(bounds.X + loAt.X, bounds.Y + loAt.Y, loSize.Width, loSize.Height);
      }

      #endregion

      #region Drawing

      private static Pen MakePen(Color color, float width, LinePatternEnum pattern)
      {
         Pen loPen = new Pen(color, Math.Max(1, width));
         switch (pattern)
         {
            case LinePatternEnum.Dash: loPen.DashStyle = DashStyle.Dash; break;
            case LinePatternEnum.Dot: loPen.DashStyle = DashStyle.Dot; break;
            case LinePatternEnum.DashDot: loPen.DashStyle = DashStyle.DashDot; break;
            case LinePatternEnum.DashDotDot: loPen.DashStyle = DashStyle.DashDotDot; break;
         }
         return loPen;
      }

      private static void DrawBorder(Graphics g, ChartBorder border, Rectangle r)
      {
         if (border.BorderStyle == BorderStyleEnum.None) return;
         r.Width -= 1;
         r.Height -= 1;
         if (border.BorderStyle == BorderStyleEnum.Raised) ControlPaint.DrawBorder3D(g, r, Border3DStyle.Raised);
         else using (Pen p = new Pen(border.Color)) g.DrawRectangle(p, r);
      }

      private void Render(Graphics g, Rectangle bounds)
      {
         using (SolidBrush b = new SolidBrush(BackColor)) g.FillRectangle(b, bounds);
         Area loArea = ChartArea;
         if (loArea.Style.BackColor.A > 0) using (SolidBrush b = new SolidBrush(loArea.Style.BackColor)) g.FillRectangle(b, loArea.Bounds);
         DrawBorder(g, loArea.Style.Border, loArea.Bounds);
         Rectangle p = Plot;
         if (loArea.PlotArea.BackColor.A > 0) using (SolidBrush b = new SolidBrush(loArea.PlotArea.BackColor)) g.FillRectangle(b, p);

         Region loClip = g.Clip;
         g.SetClip(p);
         foreach (AlarmZone z in loArea.PlotArea.AlarmZones)
         {
            if (!z.Visible) continue;
            PointF a = Map(0, z.NearExtent, z.LowerExtent), c = Map(0, z.FarExtent, z.UpperExtent);
            RectangleF r = RectangleF.FromLTRB(Math.Min(a.X, c.X), Math.Min(a.Y, c.Y), Math.Max(a.X, c.X), Math.Max(a.Y, c.Y));
            using (SolidBrush b = new SolidBrush(z.BackColor)) g.FillRectangle(b, r);
            using (Pen pen = new Pen(z.ForeColor)) g.DrawRectangle(pen, r.X, r.Y, r.Width, r.Height);
         }
         DrawGrid(g, loArea.AxisX);
         DrawGrid(g, loArea.AxisY);
         // Group1 is drawn first, so that Group0 stands in front of it (the section and grinding bands behind the profiles).
         foreach (ChartGroup loGroup in new[] { ChartGroups.Group1, ChartGroups.Group0 })
         {
            foreach (ChartDataSeries s in loGroup.ChartData.SeriesList)
               if (s.Display != SeriesDisplayEnum.Hide) DrawSeries(g, loGroup, s);
            foreach (TrendLine t in loGroup.ChartData.TrendsList)
            {
               RegressionStatistics r = t.RegressionStatistics;
               if (r == null) continue;
               using (Pen pen = MakePen(t.LineStyle.Color, t.LineStyle.Thickness, t.LineStyle.Pattern))
                  g.DrawLine(pen, Map(loGroup.Index, loArea.AxisX.Min, r.Intercept + r.Slope * loArea.AxisX.Min), Map(loGroup.Index, loArea.AxisX.Max, r.Intercept + r.Slope * loArea.AxisX.Max));
            }
         }
         g.Clip = loClip;
         if (loArea.PlotArea.Boxed) g.DrawRectangle(Pens.Black, p.X, p.Y, p.Width - 1, p.Height - 1);

         DrawAxis(g, loArea.AxisX);
         DrawAxis(g, loArea.AxisY);
         DrawAxis(g, loArea.AxisY2);
         DrawLabels(g);
         DrawLegend(g);
         DrawBorder(g, Style.Border, bounds);
      }

      private void DrawGrid(Graphics g, Axis axis)
      {
         if (!axis.GridMajor.Visible) return;
         using (Pen pen = MakePen(axis.GridMajor.Color, 1, axis.GridMajor.Pattern))
         {
            foreach (double v in Ticks(axis))
            {
               float f = ToPixel(axis, v);
               if (IsVertical(axis)) g.DrawLine(pen, Plot.Left, f, Plot.Right, f);
               else g.DrawLine(pen, f, Plot.Top, f, Plot.Bottom);
            }
         }
      }

      private void DrawSeries(Graphics g, ChartGroup group, ChartDataSeries series)
      {
         List<double> laX = series.X.Data, laY = series.Y.Data;
         int n = Math.Min(laX.Count, laY.Count);
         int liStep = series.PlotFilterMethod == PlotFilterMethodEnum.EveryNth ? Math.Max(1, series.PlotFilter) : 1;
         float lfBase = ToPixel(YAxisOf(group.Index), Math.Max(YAxisOf(group.Index).Min, Math.Min(0, YAxisOf(group.Index).Max)));
         ChartLineStyle ls = series.LineStyle;
         List<PointF> loPoints = new List<PointF>();
         List<List<PointF>> loRuns = new List<List<PointF>> { loPoints };
         for (int i = 0; i < n; i += liStep)
         {
            if (double.IsNaN(laX[i]) || double.IsNaN(laY[i]) || (YAxisOf(group.Index).IsLogarithmic && laY[i] <= 0))
            {
               if (loPoints.Count > 0) loRuns.Add(loPoints = new List<PointF>());
               continue;
            }
            loPoints.Add(Map(group.Index, laX[i], laY[i]));
         }

         switch (group.ChartType)
         {
            case Chart2DTypeEnum.Bar:
               using (SolidBrush b = new SolidBrush(ls.Color))
               {
                  List<PointF> loAll = loRuns.SelectMany();
                  float lfWidth = float.MaxValue;
                  for (int i = 1; i < loAll.Count; i++) lfWidth = Math.Min(lfWidth, Math.Max(1, Math.Abs(loAll[i].X - loAll[i - 1].X) * 0.8f));
                  if (lfWidth == float.MaxValue) lfWidth = 10;
                  foreach (PointF pt in loAll) g.FillRectangle(b, pt.X - lfWidth / 2, Math.Min(pt.Y, lfBase), lfWidth, Math.Abs(lfBase - pt.Y));
               }
               return;
            case Chart2DTypeEnum.Candle:
               DrawCandles(g, group, series, n);
               return;
         }
         foreach (List<PointF> loRun in loRuns)
         {
            if (loRun.Count == 0) continue;
            List<PointF> loLine = loRun;
            if (group.ChartType == Chart2DTypeEnum.Step)
            {
               loLine = new List<PointF>();
               for (int i = 0; i < loRun.Count; i++)
               {
                  if (i > 0) loLine.Add(new PointF(loRun[i].X, loRun[i - 1].Y));
                  loLine.Add(loRun[i]);
               }
            }
            if (group.ChartType == Chart2DTypeEnum.Area && loLine.Count > 1)
            {
               // The area closes on the value axis' base: a vertical line where the chart is inverted.
               PointF loLast = loLine[loLine.Count - 1], loFirst = loLine[0];
               List<PointF> loPolygon = new List<PointF>(loLine) { ChartArea.Inverted ? new PointF(lfBase, loLast.Y) : new PointF(loLast.X, lfBase), ChartArea.Inverted ? new PointF(lfBase, loFirst.Y) : new PointF(loFirst.X, lfBase) };
               using (SolidBrush b = new SolidBrush(series.FillStyle.AreaColor(ls))) g.FillPolygon(b, loPolygon.ToArray());
               if (!group.ShowOutline) continue;
            }
            if (ls.Pattern != LinePatternEnum.None && loLine.Count > 1)
               using (Pen pen = MakePen(ls.Color, ls.Thickness, ls.Pattern)) g.DrawLines(pen, loLine.ToArray());
            if (series.SymbolStyle.Shape != SymbolShapeEnum.None)
               foreach (PointF pt in loRun) DrawSymbol(g, series.SymbolStyle, pt);
         }
      }

      private void DrawCandles(Graphics g, ChartGroup group, ChartDataSeries series, int n)
      {
         List<double> laX = series.X.Data, laHigh = series.Y.Data, laLow = series.Y1.Data, laOpen = series.Y2.Data, laClose = series.Y3.Data;
         using (Pen pen = new Pen(series.LineStyle.Color, series.LineStyle.Thickness))
         using (SolidBrush b = new SolidBrush(series.FillStyle.Color1))
         {
            for (int i = 0; i < n && i < laLow.Count; i++)
            {
               PointF h = Map(group.Index, laX[i], laHigh[i]), l = Map(group.Index, laX[i], laLow[i]);
               g.DrawLine(pen, h, l);
               if (i >= laOpen.Count || i >= laClose.Count) continue;
               PointF o = Map(group.Index, laX[i], laOpen[i]), c = Map(group.Index, laX[i], laClose[i]);
               RectangleF r = RectangleF.FromLTRB(o.X - 3, Math.Min(o.Y, c.Y), o.X + 3, Math.Max(o.Y, c.Y));
               if (!group.HiLoData.FillTransparent) g.FillRectangle(b, r);
               g.DrawRectangle(pen, r.X, r.Y, r.Width, r.Height);
            }
         }
      }

      private static void DrawSymbol(Graphics g, ChartSymbolStyle style, PointF pt)
      {
         float r = style.Size / 2f;
         RectangleF box = new RectangleF(pt.X - r, pt.Y - r, style.Size, style.Size);
         using (SolidBrush b = new SolidBrush(style.Color))
         using (Pen pen = new Pen(style.OutlineColor, style.OutlineWidth))
         {
            switch (style.Shape)
            {
               case SymbolShapeEnum.Dot:
                  g.FillEllipse(b, box);
                  g.DrawEllipse(pen, box);
                  break;
               case SymbolShapeEnum.Box:
                  g.FillRectangle(b, box);
                  g.DrawRectangle(pen, box.X, box.Y, box.Width, box.Height);
                  break;
               case SymbolShapeEnum.Star:
                  g.DrawLine(pen, pt.X - r, pt.Y, pt.X + r, pt.Y);
                  g.DrawLine(pen, pt.X, pt.Y - r, pt.X, pt.Y + r);
                  g.DrawLine(pen, pt.X - r, pt.Y - r, pt.X + r, pt.Y + r);
                  g.DrawLine(pen, pt.X - r, pt.Y + r, pt.X + r, pt.Y - r);
                  break;
            }
         }
      }

      private void DrawAxis(Graphics g, Axis axis)
      {
         if (!axis.Visible) return;
         Rectangle p = Plot;
         bool lbVertical = IsVertical(axis);
         bool lbFar = axis == ChartArea.AxisY2;
         using (Pen pen = new Pen(axis.ForeColor, axis.Thickness))
         using (SolidBrush b = new SolidBrush(axis.ForeColor))
         {
            if (lbVertical) g.DrawLine(pen, lbFar ? p.Right : p.Left, p.Top, lbFar ? p.Right : p.Left, p.Bottom);
            else g.DrawLine(pen, p.Left, lbFar ? p.Top : p.Bottom, p.Right, lbFar ? p.Top : p.Bottom);
            float lfExtent = 0;
            foreach (double v in Ticks(axis))
            {
               float f = ToPixel(axis, v);
               string s = FormatValue(axis, v);
               SizeF sz = g.MeasureString(s, axis.Font);
               if (lbVertical)
               {
                  float x = lbFar ? p.Right : p.Left;
                  g.DrawLine(pen, x, f, x + (lbFar ? 4 : -4), f);
                  g.DrawString(s, axis.Font, b, lbFar ? x + 5 : x - 5 - sz.Width, f - sz.Height / 2);
                  lfExtent = Math.Max(lfExtent, sz.Width + 5);
               }
               else
               {
                  float y = lbFar ? p.Top : p.Bottom;
                  g.DrawLine(pen, f, y, f, y + (lbFar ? -4 : 4));
                  g.DrawString(s, axis.Font, b, f - sz.Width / 2, lbFar ? y - 5 - sz.Height : y + 5);
                  lfExtent = Math.Max(lfExtent, sz.Height + 5);
               }
            }
            if (string.IsNullOrEmpty(axis.Text)) return;
            SizeF t = g.MeasureString(axis.Text, axis.Font);
            if (lbVertical)
            {
               GraphicsState loState = g.Save();
               float x = lbFar ? p.Right + lfExtent + 2 + t.Height : p.Left - lfExtent - 2 - t.Height;
               g.TranslateTransform(x, p.Top + p.Height / 2f);
               g.RotateTransform(lbFar ? 90 : -90);
               g.DrawString(axis.Text, axis.Font, b, -t.Width / 2, lbFar ? -t.Height : 0);
               g.Restore(loState);
            }
            else
            {
               g.DrawString(axis.Text, axis.Font, b, p.Left + (p.Width - t.Width) / 2, lbFar ? p.Top - lfExtent - t.Height : p.Bottom + lfExtent);
            }
         }
      }

      private void DrawLabels(Graphics g)
      {
         foreach (Label l in ChartLabels.LabelsCollection)
         {
            if (!l.Visible) continue;
            PointF at = l.AttachMethod == AttachMethodEnum.DataCoordinate
               ? Map(l.AttachMethodData.GroupIndex, l.AttachMethodData.X, l.AttachMethodData.Y)
               : new PointF((float)l.AttachMethodData.X, (float)l.AttachMethodData.Y);
            Font loFont = l.Style.Font ?? Font;
            SizeF sz = g.MeasureString(l.Text, loFont);
            PointF loBox;
            switch (l.Compass)
            {
               case LabelCompassEnum.North: loBox = new PointF(at.X - sz.Width / 2, at.Y - l.Offset - sz.Height); break;
               case LabelCompassEnum.South: loBox = new PointF(at.X - sz.Width / 2, at.Y + l.Offset); break;
               case LabelCompassEnum.East: loBox = new PointF(at.X + l.Offset, at.Y - sz.Height / 2); break;
               case LabelCompassEnum.West: loBox = new PointF(at.X - l.Offset - sz.Width, at.Y - sz.Height / 2); break;
               default: loBox = new PointF(at.X - sz.Width / 2, at.Y - sz.Height / 2); break;
            }
            l.Bounds = Rectangle.Round(new RectangleF(loBox, sz));
            if (l.Connected) using (Pen pen = new Pen(l.Style.ForeColor)) g.DrawLine(pen, at, new PointF(at.X, l.Compass == LabelCompassEnum.South ? loBox.Y : loBox.Y + sz.Height));
            if (l.Style.BackColor.A > 0) using (SolidBrush b = new SolidBrush(l.Style.BackColor)) g.FillRectangle(b, l.Bounds);
            DrawBorder(g, l.Style.Border, l.Bounds);
            using (SolidBrush b = new SolidBrush(l.Style.ForeColor)) g.DrawString(l.Text, loFont, b, loBox);
         }
      }

      private void DrawLegend(Graphics g)
      {
         Rectangle r = Legend.Bounds;
         if (r.IsEmpty) return;
         using (SolidBrush b = new SolidBrush(Legend.Style.BackColor)) g.FillRectangle(b, r);
         DrawBorder(g, Legend.Style.Border, r);
         Font loFont = Legend.Style.Font ?? Font;
         float x = r.Left + 3, y = r.Top + 3, lfRowHeight = 0;
         foreach (var e in LegendEntries())
         {
            SizeF sz = g.MeasureString(e.Item1 ?? "", loFont);
            if (x > r.Left + 3 && (Legend.Orientation == LegendOrientationEnum.Vertical || x + sz.Width + 30 > r.Right))
            {
               x = r.Left + 3;
               y += lfRowHeight;
            }
            float lfMid = y + (sz.Height + 4) / 2;
            if (e.Item2.Pattern != LinePatternEnum.None)
               using (Pen pen = MakePen(e.Item2.Color, e.Item2.Thickness, e.Item2.Pattern)) g.DrawLine(pen, x + 2, lfMid, x + 22, lfMid);
            if (e.Item3 != null && e.Item3.Shape != SymbolShapeEnum.None) DrawSymbol(g, e.Item3, new PointF(x + 12, lfMid));
            using (SolidBrush b = new SolidBrush(Legend.Style.ForeColor)) g.DrawString(e.Item1 ?? "", loFont, b, x + 26, y + 2);
            x += sz.Width + 30;
            lfRowHeight = sz.Height + 4;
         }
      }

      #endregion
   }

   internal static class RunExtensions
   {
      public static List<PointF> SelectMany(this List<List<PointF>> runs)
      {
         List<PointF> loAll = new List<PointF>();
         foreach (List<PointF> r in runs) loAll.AddRange(r);
         return loAll;
      }
   }
}
