// Stand-in for the ComponentOne C1Chart control (C1.Win.C1Chart): the chart's parts, written from
// the callers in this code base. C1Chart.cs draws them.
using System;
using System.Collections;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;

namespace C1.Win.C1Chart
{
   public enum AxisIdEnum { X, Y, Y2 }
   public enum LinePatternEnum { Solid = 0, Dash = 1, Dot = 2, DashDot = 3, DashDotDot = 4, None = 5 }
   public enum PlotFilterMethodEnum { EveryNth }
   public enum SymbolShapeEnum { None, Dot, Box, Star }
   public enum HatchStyleEnum { None }
   public enum FormatEnum { General, Numeric, NumericGeneral, DefaultNumber }
   public enum TickMarksEnum { None, Outside }
   public enum CompassEnum { North, South, East, West }
   public enum LegendOrientationEnum { Horizontal, Vertical }
   public enum BorderStyleEnum { None, Solid, Raised }
   public enum Chart2DTypeEnum { XYPlot, Area, Step, Bar, Candle }
   public enum FillTypeEnum { Solid }
   public enum SeriesDisplayEnum { Show, ExcludeHoles, Hide }
   public enum AlarmZoneShapeEnum { Rectangle }
   public enum LabelCompassEnum { North, South, East, West, Center }
   public enum AttachMethodEnum { Coordinate, DataCoordinate }
   public enum ChartRegionEnum { Outside, Chart, ChartArea, PlotArea, Legend, Labels }

   public class ChartBorder
   {
      public BorderStyleEnum BorderStyle { get; set; } = BorderStyleEnum.None;
      public Color Color { get; set; } = Color.Black;
   }

   public class Style
   {
      public Color BackColor { get; set; } = Color.Transparent;
      public Color ForeColor { get; set; } = Color.Black;
      public Font Font { get; set; }
      public ChartBorder Border { get; } = new ChartBorder();
   }

   public class Margins
   {
      public int Left { get; set; } = 10;
      public int Right { get; set; } = 10;
      public int Top { get; set; } = 10;
      public int Bottom { get; set; } = 10;

      public void SetMargins(int left, int top, int right, int bottom)
      {
         Left = left; Top = top; Right = right; Bottom = bottom;
      }
   }

   public class ChartGridStyle
   {
      public bool AutoSpace { get; set; } = true;
      public Color Color { get; set; } = Color.LightGray;
      public LinePatternEnum Pattern { get; set; } = LinePatternEnum.Dash;
      public bool Visible { get; set; }
   }

   /// <summary>
   /// Setting Min, Max or UnitMajor turns the matching Auto flag off; drawing fills the automatic
   /// values in, so they can be read after GetImage.
   /// </summary>
   public class Axis
   {
      internal readonly C1Chart Owner;
      private double mfMin, mfMax = 1, mfUnitMajor = 0.2;
      private bool mbAutoMajor = true;
      internal Rectangle Bounds;
      /// <summary>The span (Max - Min) that the axis was last laid out for.</summary>
      internal double AutoMajorSpan = double.NaN;

      internal Axis(C1Chart owner) { Owner = owner; }

      public FormatEnum AnnoFormat { get; set; } = FormatEnum.Numeric;
      public string AnnoFormatString { get; set; } = "";
      /// <summary>Setting it lets the next layout pick the unit anew.</summary>
      public bool AutoMajor { get => mbAutoMajor; set { mbAutoMajor = value; AutoMajorSpan = double.NaN; } }
      public bool AutoMin { get; set; } = true;
      public bool AutoMax { get; set; } = true;
      public Font Font { get; set; } = new Font(FontFamily.GenericSansSerif, 8.25f);
      public Color ForeColor { get; set; } = Color.Black;
      public ChartGridStyle GridMajor { get; } = new ChartGridStyle();
      public ChartGridStyle GridMinor { get; } = new ChartGridStyle();
      public bool OnTop { get; set; }
      public bool Reversed { get; set; }
      public bool IsLogarithmic { get; set; }
      public string Text { get; set; } = "";
      public int Thickness { get; set; } = 1;
      public TickMarksEnum TickMinor { get; set; } = TickMarksEnum.None;
      public bool Visible { get; set; } = true;

      public double Min { get => mfMin; set { mfMin = value; AutoMin = false; } }
      public double Max { get => mfMax; set { mfMax = value; AutoMax = false; } }
      public double UnitMajor { get => mfUnitMajor; set { mfUnitMajor = value; AutoMajor = false; } }

      public void SetMinMax(double min, double max)
      {
         Min = min;
         Max = max;
         Owner?.Invalidate();
      }

      public Rectangle GetAxisRect()
      {
         Owner?.DoLayout(Owner.ClientRectangle);
         return Bounds;
      }

      internal void SetAuto(double min, double max, double unit)
      {
         if (AutoMin) mfMin = min;
         if (AutoMax) mfMax = max;
         if (AutoMajor) mfUnitMajor = unit;
      }
   }

   public class AlarmZone
   {
      public string Name { get; set; } = "";
      public Color BackColor { get; set; } = Color.Red;
      public Color ForeColor { get; set; } = Color.Red;
      public double NearExtent { get; set; }
      public double FarExtent { get; set; }
      public double LowerExtent { get; set; }
      public double UpperExtent { get; set; }
      public AlarmZoneShapeEnum Shape { get; set; }
      public bool Visible { get; set; } = true;
   }

   public class AlarmZonesCollection : Collection<AlarmZone>
   {
      public AlarmZone AddNewZone()
      {
         AlarmZone loZone = new AlarmZone();
         Add(loZone);
         return loZone;
      }
   }

   public class PlotArea
   {
      public Color BackColor { get; set; } = Color.Transparent;
      public HatchStyleEnum HatchStyle { get; set; }
      public bool Boxed { get; set; }
      public AlarmZonesCollection AlarmZones { get; } = new AlarmZonesCollection();
      public Size Size => Bounds.Size;
      internal Rectangle Bounds;
   }

   public class Area
   {
      internal Area(C1Chart owner)
      {
         AxisX = new Axis(owner);
         AxisY = new Axis(owner);
         AxisY2 = new Axis(owner) { Visible = false };
      }

      public PlotArea PlotArea { get; } = new PlotArea();
      public Axis AxisX { get; }
      public Axis AxisY { get; }
      public Axis AxisY2 { get; }
      public Margins Margins { get; } = new Margins();
      public Style Style { get; } = new Style();
      public bool Inverted { get; set; }
      /// <summary>-1 in a coordinate means placed automatically.</summary>
      public Point LocationDefault { get; set; } = new Point(-1, -1);
      public Point Location => Bounds.Location;
      public Size Size
      {
         get => Bounds.Size;
         set
         {
            SizeDefault = value;
            Bounds.Size = new Size(value.Width >= 0 ? value.Width : Bounds.Width, value.Height >= 0 ? value.Height : Bounds.Height);
         }
      }
      internal Size SizeDefault = new Size(-1, -1);
      internal Rectangle Bounds;
   }

   public class Legend
   {
      public Style Style { get; } = new Style { BackColor = Color.White };
      public bool Visible { get; set; }
      public CompassEnum Compass { get; set; } = CompassEnum.East;
      public LegendOrientationEnum Orientation { get; set; } = LegendOrientationEnum.Vertical;
      /// <summary>-1 in a coordinate means placed by Compass.</summary>
      public Point Location
      {
         get => Bounds.Location;
         set
         {
            LocationDefault = value;
            Bounds.Location = new Point(value.X >= 0 ? value.X : Bounds.X, value.Y >= 0 ? value.Y : Bounds.Y);
         }
      }
      public Size Size => Bounds.Size;
      internal Point LocationDefault = new Point(-1, -1);
      internal Rectangle Bounds;
   }

   public class ChartLineStyle
   {
      public Color Color { get; set; } = Color.Black;
      public LinePatternEnum Pattern { get; set; } = LinePatternEnum.Solid;
      public int Thickness { get; set; } = 1;
   }

   public class ChartSymbolStyle
   {
      public Color Color { get; set; } = Color.Black;
      public Color OutlineColor { get; set; } = Color.Black;
      public int OutlineWidth { get; set; } = 1;
      public SymbolShapeEnum Shape { get; set; } = SymbolShapeEnum.Box;
      public int Size { get; set; } = 5;
   }

   public class ChartFillStyle
   {
      private Color? mcColor1;
      public Color Color1 { get => mcColor1 ?? Color.LightGray; set => mcColor1 = value; }
      /// <summary>An area with no fill colour of its own is filled in its line colour.</summary>
      internal Color AreaColor(ChartLineStyle line) => mcColor1 ?? line.Color;
      public FillTypeEnum FillType { get; set; }
   }

   /// <summary>
   /// Values of one coordinate of a series, held as doubles, or read from the chart's DataSource
   /// when DataField is set.
   /// </summary>
   public class ChartDataArray
   {
      internal readonly ChartDataSeries Series;
      internal List<double> Values = new List<double>();

      internal ChartDataArray(ChartDataSeries series) { Series = series; }

      public string DataField { get; set; } = "";

      public int Length => Data.Count;

      public object this[int index]
      {
         get => index < Data.Count ? (object)Data[index] : null;
         set
         {
            while (Values.Count <= index) Values.Add(double.NaN);
            Values[index] = ToDouble(value);
         }
      }

      public bool CopyDataIn(object data)
      {
         if (!(data is IEnumerable loItems)) return false;
         List<double> loValues = new List<double>();
         foreach (object loItem in loItems) loValues.Add(ToDouble(loItem));
         Values = loValues;
         return true;
      }

      public object CopyDataOut(Type type)
      {
         Array laData = Array.CreateInstance(type, Data.Count);
         for (int i = 0; i < laData.Length; i++) laData.SetValue(Convert.ChangeType(Data[i], type), i);
         return laData;
      }

      public object CopyDataOut() => Data.ToArray();

      public void Add(object value) => Values.Add(ToDouble(value));

      internal List<double> Data
      {
         get
         {
            object loSource = Series.Owner?.Owner?.Owner?.DataSource;
            if (string.IsNullOrEmpty(DataField) || loSource == null) return Values;
            IList loList = ListBindingHelper.GetList(loSource) as IList;
            PropertyDescriptor loField = loList == null ? null : ListBindingHelper.GetListItemProperties(loList).Find(DataField, true);
            List<double> loValues = new List<double>();
            if (loField != null)
               foreach (object loItem in loList) loValues.Add(ToDouble(loField.GetValue(loItem)));
            return loValues;
         }
      }

      internal static double ToDouble(object value)
      {
         if (value == null || value is DBNull) return double.NaN;
         if (value is DateTime ldDate) return ldDate.ToOADate();
         return Convert.ToDouble(value, System.Globalization.CultureInfo.InvariantCulture);
      }
   }

   public class PointData
   {
      private readonly ChartDataSeries moSeries;

      internal PointData(ChartDataSeries series) { moSeries = series; }

      /// <summary>Sizes every coordinate array, padding with holes.</summary>
      public int Length
      {
         get => moSeries.Length;
         set
         {
            foreach (ChartDataArray loArray in moSeries.Arrays)
            {
               while (loArray.Values.Count < value) loArray.Values.Add(double.NaN);
               if (loArray.Values.Count > value) loArray.Values.RemoveRange(value, loArray.Values.Count - value);
            }
         }
      }
   }

   public class ChartDataSeries
   {
      internal ChartDataSeriesCollection Owner;

      public ChartDataSeries()
      {
         X = new ChartDataArray(this);
         Y = new ChartDataArray(this);
         Y1 = new ChartDataArray(this);
         Y2 = new ChartDataArray(this);
         Y3 = new ChartDataArray(this);
         PointData = new PointData(this);
      }

      public ChartDataArray X { get; }
      public ChartDataArray Y { get; }
      public ChartDataArray Y1 { get; }
      public ChartDataArray Y2 { get; }
      public ChartDataArray Y3 { get; }
      public PointData PointData { get; }
      public ChartLineStyle LineStyle { get; set; } = new ChartLineStyle();
      public ChartSymbolStyle SymbolStyle { get; set; } = new ChartSymbolStyle();
      public ChartFillStyle FillStyle { get; } = new ChartFillStyle();
      public int PlotFilter { get; set; } = 1;
      public PlotFilterMethodEnum PlotFilterMethod { get; set; }
      public SeriesDisplayEnum Display { get; set; } = SeriesDisplayEnum.Show;
      public string Label { get; set; } = "";
      public bool LegendEntry { get; set; } = true;
      public object Tag { get; set; }
      public int Length => Math.Min(X.Length, Y.Length);

      internal IEnumerable<ChartDataArray> Arrays => new[] { X, Y, Y1, Y2, Y3 };
   }

   public class ChartDataSeriesCollection : Collection<ChartDataSeries>
   {
      internal ChartGroup Owner;

      public ChartDataSeries AddNewSeries()
      {
         ChartDataSeries loSeries = new ChartDataSeries();
         Add(loSeries);
         return loSeries;
      }

      protected override void InsertItem(int index, ChartDataSeries item)
      {
         // A series that is already in the list (AddSeriesWithStyle then Add) stays once.
         if (Contains(item)) return;
         item.Owner = this;
         base.InsertItem(index, item);
      }
   }

   public class RegressionStatistics
   {
      public double Slope { get; internal set; }
      public double Intercept { get; internal set; }
      public double Rsq { get; internal set; }
   }

   /// <summary>A least squares line through one series of its group.</summary>
   public class TrendLine
   {
      internal TrendsCollection Owner;

      public ChartLineStyle LineStyle { get; } = new ChartLineStyle { Color = Color.Red };
      public bool LegendEntry { get; set; } = true;
      public string Text { get; set; } = "";
      public int SeriesIndex { get; set; }

      public RegressionStatistics RegressionStatistics
      {
         get
         {
            ChartDataSeriesCollection loList = Owner?.Owner?.SeriesList;
            if (loList == null || SeriesIndex < 0 || SeriesIndex >= loList.Count) return null;
            List<double> laX = loList[SeriesIndex].X.Data, laY = loList[SeriesIndex].Y.Data;
            double n = 0, sx = 0, sy = 0, sxx = 0, sxy = 0, syy = 0;
            for (int i = 0; i < Math.Min(laX.Count, laY.Count); i++)
            {
               double x = laX[i], y = laY[i];
               if (double.IsNaN(x) || double.IsNaN(y)) continue;
               n++; sx += x; sy += y; sxx += x * x; sxy += x * y; syy += y * y;
            }
            double lfDx = n * sxx - sx * sx, lfDy = n * syy - sy * sy;
            if (n < 2 || lfDx == 0) return null;
            double lfSlope = (n * sxy - sx * sy) / lfDx;
            double lfR = lfDy == 0 ? 1 : (n * sxy - sx * sy) / Math.Sqrt(lfDx * lfDy);
            return new RegressionStatistics { Slope = lfSlope, Intercept = (sy - lfSlope * sx) / n, Rsq = lfR * lfR };
         }
      }
   }

   public class TrendsCollection : Collection<TrendLine>
   {
      internal ChartData Owner;

      protected override void InsertItem(int index, TrendLine item)
      {
         item.Owner = this;
         base.InsertItem(index, item);
      }
   }

   public class ChartData
   {
      internal ChartData(ChartGroup group)
      {
         SeriesList = new ChartDataSeriesCollection { Owner = group };
         TrendsList = new TrendsCollection { Owner = this };
      }

      public ChartDataSeriesCollection SeriesList { get; }
      public TrendsCollection TrendsList { get; }
      public double MinX => Extreme(s => s.X, Math.Min);
      public double MaxX => Extreme(s => s.X, Math.Max);
      public double MinY => Extreme(s => s.Y, Math.Min);
      public double MaxY => Extreme(s => s.Y, Math.Max);

      private double Extreme(Func<ChartDataSeries, ChartDataArray> coordinate, Func<double, double, double> pick)
      {
         double lfResult = double.NaN;
         // A hidden series is not drawn but still counts toward the group's data range.
         foreach (ChartDataSeries loSeries in SeriesList)
         {
            foreach (double v in coordinate(loSeries).Data)
               if (!double.IsNaN(v) && !double.IsInfinity(v)) lfResult = double.IsNaN(lfResult) ? v : pick(lfResult, v);
         }
         return lfResult;
      }
   }

   public class HiLoData
   {
      public bool FillTransparent { get; set; }
   }

   public class ChartGroup
   {
      internal readonly C1Chart Owner;
      internal readonly int Index;

      internal ChartGroup(C1Chart owner, int index)
      {
         Owner = owner;
         Index = index;
         ChartData = new ChartData(this);
      }

      public Chart2DTypeEnum ChartType { get; set; }
      public bool ShowOutline { get; set; } = true;
      public HiLoData HiLoData { get; } = new HiLoData();
      public ChartData ChartData { get; }

      /// <summary>Turns a client pixel into data coordinates on this group's axes.</summary>
      public bool CoordToDataCoord(int x, int y, ref double xd, ref double yd)
      {
         return Owner.CoordToData(this, x, y, ref xd, ref yd);
      }
   }

   public class ChartGroups
   {
      internal ChartGroups(C1Chart owner)
      {
         Group0 = new ChartGroup(owner, 0);
         Group1 = new ChartGroup(owner, 1);
      }

      public ChartGroup Group0 { get; }
      public ChartGroup Group1 { get; }
      public ChartGroup this[int index] => index == 0 ? Group0 : Group1;
   }

   public class AttachMethodData
   {
      public double X { get; set; }
      public double Y { get; set; }
      public int GroupIndex { get; set; }
   }

   public class Label : IDisposable
   {
      public string Name { get; set; } = "";
      public string Text { get; set; } = "";
      public string TooltipText { get; set; } = "";
      public bool Visible { get; set; } = true;
      public bool Connected { get; set; }
      public int Offset { get; set; }
      public LabelCompassEnum Compass { get; set; }
      public AttachMethodEnum AttachMethod { get; set; }
      public AttachMethodData AttachMethodData { get; } = new AttachMethodData();
      public Style Style { get; } = new Style();
      internal Rectangle Bounds;

      public void Dispose() { }
   }

   public class LabelsCollection : Collection<Label>
   {
      public Label AddNewLabel()
      {
         Label loLabel = new Label();
         Add(loLabel);
         return loLabel;
      }
   }

   public class ChartLabels
   {
      public LabelsCollection LabelsCollection { get; } = new LabelsCollection();
      public Label this[int index] => LabelsCollection[index];

      /// <summary>Finds the topmost visible label under a client pixel.</summary>
      public bool LabelFromCoord(int x, int y, ref int index)
      {
         for (int i = LabelsCollection.Count - 1; i >= 0; i--)
         {
            if (LabelsCollection[i].Visible && LabelsCollection[i].Bounds.Contains(x, y))
            {
               index = i;
               return true;
            }
         }
         return false;
      }
   }

   public class TransformEventArgs : CancelEventArgs
   {
      public double MinX { get; set; }
      public double MaxX { get; set; }
      public double MinY { get; set; }
      public double MaxY { get; set; }
   }

   public delegate void TransformEventHandler(object sender, TransformEventArgs e);

   public class Action
   {
      public string Name { get; internal set; }
      public MouseButtons MouseButton { get; set; }
      public Keys Modifier { get; set; }
   }

   public class ActionsCollection : Collection<Action>
   {
      public Action this[string name]
      {
         get
         {
            foreach (Action loAction in this) if (loAction.Name == name) return loAction;
            return null;
         }
      }
   }

   /// <summary>Mouse zoom and pan. Rotate and Scale have no meaning on a 2D chart and do nothing.</summary>
   public class Interaction
   {
      public bool Enabled { get; set; }

      public ActionsCollection Actions { get; } = new ActionsCollection
      {
         new Action { Name = "Zoom", MouseButton = MouseButtons.Left, Modifier = Keys.Shift },
         new Action { Name = "Translate", MouseButton = MouseButtons.Left, Modifier = Keys.Control },
         new Action { Name = "Rotate", MouseButton = MouseButtons.None },
         new Action { Name = "Scale", MouseButton = MouseButtons.None },
      };
   }
}
