// Stand-in for the ComponentOne C1FlexGrid control (C1.Win.C1FlexGrid), written from the callers in
// this code base. It holds cells itself or reads them from a bound list or DataTable, draws them on
// screen and renders a cell range, with the fixed rows and columns, to an image.
using System;
using System.Collections;
using System.Collections.Generic;
using System.ComponentModel;
using System.Data;
using System.Drawing;
using System.Drawing.Imaging;
using System.Globalization;
using System.Windows.Forms;
using C1.C1Pdf;
using PdfSharp.Drawing;

namespace C1.Win.C1FlexGrid
{
   public class C1FlexGrid : Control
   {
      private object moDataSource;
      private IBindingList moBindingList;
      private bool mbRedraw = true, mbGenerated;
      private int miTopRow = 1, miLeftCol = 1;
      private readonly VScrollBar moVScroll = new VScrollBar { Visible = false };
      private CellRange moSelection;

      public C1FlexGrid()
      {
         SetStyle(ControlStyles.AllPaintingInWmPaint | ControlStyles.UserPaint | ControlStyles.OptimizedDoubleBuffer | ControlStyles.ResizeRedraw | ControlStyles.Selectable, true);
         Styles = new CellStyleCollection();
         Rows = new RowCollection(this);
         Cols = new ColumnCollection(this);
         Rows.Count = 1;
         // One fixed and one data column: callers format column 0 after dropping the fixed one
         // and before binding.
         Cols.Count = 2;
         Rows.DefaultSize = Font.Height + 4;
         BackColor = SystemColors.AppWorkspace;
         moVScroll.Dock = DockStyle.Right;
         moVScroll.ValueChanged += (s, e) => TopRow = Rows.Fixed + moVScroll.Value;
         Controls.Add(moVScroll);
      }

      public RowCollection Rows { get; }
      public ColumnCollection Cols { get; }
      public CellStyleCollection Styles { get; private set; }
      public CellRange Selection => moSelection;
      public AllowDraggingEnum AllowDragging { get; set; }
      public AllowSortingEnum AllowSorting { get; set; } = AllowSortingEnum.SingleColumn;
      public bool AllowEditing { get; set; } = true;
      public bool AutoGenerateColumns { get; set; } = true;
      public bool AutoResize { get; set; } = true;
      public SelectionModeEnum SelectionMode { get; set; }
      public DrawModeEnum DrawMode { get; set; }
      public Util.BaseControls.BorderStyleEnum BorderStyle { get; set; } = Util.BaseControls.BorderStyleEnum.Fixed3D;
      public HighLightEnum HighLight { get; set; }
      public ScrollBars ScrollBars { get; set; } = ScrollBars.Both;
      public ShowSortPositionEnum ShowSortPosition { get; set; }

      public event OwnerDrawCellEventHandler OwnerDrawCell;

      protected override Size DefaultSize => new Size(240, 150);

      public bool Redraw
      {
         get => mbRedraw;
         set
         {
            mbRedraw = value;
            if (value) Invalidate();
         }
      }

      protected override void OnFontChanged(EventArgs e)
      {
         Rows.DefaultSize = Font.Height + 4;
         base.OnFontChanged(e);
      }

      #region Data

      /// <summary>
      /// A DataTable, DataView or any list. The grid shows one row per item after its fixed rows,
      /// and, with AutoGenerateColumns, one column per field after its fixed columns.
      /// </summary>
      public object DataSource
      {
         get => moDataSource;
         set
         {
            if (moBindingList != null) moBindingList.ListChanged -= BoundListChanged;
            // Columns generated for the data source that is replaced go back to their defaults;
            // settings made while unbound stay.
            if (mbGenerated) { int liCount = Cols.Count; Cols.Count = Cols.Fixed; Cols.Count = liCount; mbGenerated = false; }
            moDataSource = value;
            moBindingList = value == null ? null : ListBindingHelper.GetList(value) as IBindingList;
            if (moBindingList != null) moBindingList.ListChanged += BoundListChanged;
            Bind(true);
         }
      }

      private void BoundListChanged(object sender, ListChangedEventArgs e) => Bind(e.ListChangedType == ListChangedType.PropertyDescriptorChanged);

      private void Bind(bool columns)
      {
         if (moDataSource == null)
         {
            Rows.Count = Rows.Fixed;
            return;
         }
         IList loList = (IList)ListBindingHelper.GetList(moDataSource);
         PropertyDescriptorCollection loFields = ListBindingHelper.GetListItemProperties(moDataSource);
         if (columns && AutoGenerateColumns)
         {
            // Columns already there are reused in order, so settings made before binding stay.
            Cols.Count = Cols.Fixed + loFields.Count;
            mbGenerated = true;
            DataTable loTable = (loList as DataView)?.Table;
            foreach (PropertyDescriptor loField in loFields)
            {
               Column c = Cols[Cols.Fixed + loFields.IndexOf(loField)];
               c.Name = loField.Name;
               c.Caption = loTable != null && loTable.Columns.Contains(loField.Name) ? loTable.Columns[loField.Name].Caption : loField.DisplayName;
               c.DataType = Nullable.GetUnderlyingType(loField.PropertyType) ?? loField.PropertyType;
            }
         }
         foreach (Column c in Cols) c.Field = c.Index < Cols.Fixed || string.IsNullOrEmpty(c.Name) ? null : loFields.Find(c.Name, true);
         Rows.Count = Rows.Fixed;
         foreach (object loItem in loList) Rows.Add().DataItem = loItem;
         if (AutoResize && columns) AutoSizeCols();
         UpdateScrollBar();
      }

      public object this[int row, int col]
      {
         get => GetData(row, col);
         set => SetData(row, col, value);
      }

      public object this[int row, string colName]
      {
         get => GetData(row, Cols[colName].Index);
         set => SetData(row, Cols[colName].Index, value);
      }

      public object GetData(int row, int col)
      {
         Row r = Rows[row];
         Column c = Cols[col];
         if (r.DataItem != null && c.Field != null) return c.Field.GetValue(r.DataItem);
         if (r.Data.TryGetValue(c, out object loValue)) return loValue;
         return row == 0 && Rows.Fixed > 0 && c.Index >= Cols.Fixed ? c.Caption : null;
      }

      public bool SetData(int row, int col, object value)
      {
         Row r = Rows[row];
         Column c = Cols[col];
         if (r.DataItem != null && c.Field != null)
         {
            Type loType = Nullable.GetUnderlyingType(c.Field.PropertyType) ?? c.Field.PropertyType;
            c.Field.SetValue(r.DataItem, value == null || value is DBNull ? value : Convert.ChangeType(value, loType, CultureInfo.CurrentCulture));
         }
         else if (row == 0 && Rows.Fixed > 0 && col >= Cols.Fixed) c.Caption = value?.ToString();
         else r.Data[c] = value;
         Invalidate();
         return true;
      }

      public void SetCellStyle(int row, int col, CellStyle style) => Rows[row].CellStyles[Cols[col]] = style;

      public CellRange GetCellRange(int row, int col) => GetCellRange(row, col, row, col);

      public CellRange GetCellRange(int r1, int c1, int r2, int c2) => new CellRange { r1 = r1, c1 = c1, r2 = r2, c2 = c2 };

      public void Clear(ClearFlags flags)
      {
         if ((flags & ClearFlags.Content) != 0) foreach (Row r in Rows) r.Data.Clear();
         if ((flags & ClearFlags.Style) != 0)
         {
            Styles = new CellStyleCollection();
            foreach (Row r in Rows) { r.CellStyles.Clear(); r.Style = null; }
            foreach (Column c in Cols)
            {
               c.Style = null;
               c.TextAlign = c.TextAlignFixed = null;
               c.Format = "";
            }
         }
         Invalidate();
      }

      /// <summary>Orders the scrolling rows by the values in one column; the fixed rows stay on top.</summary>
      public void Sort(SortFlags flags, int col)
      {
         List<Row> loRows = Rows.Items.GetRange(Rows.Fixed, Rows.Count - Rows.Fixed);
         Column c = Cols[col];
         int liSign = (flags & SortFlags.Descending) != 0 ? -1 : 1;
         List<KeyValuePair<Row, object>> loKeys = loRows.ConvertAll(r => new KeyValuePair<Row, object>(r, GetData(r.Index, c.Index)));
         loKeys.Sort((a, b) => liSign * CompareValues(a.Value, b.Value));
         for (int i = 0; i < loKeys.Count; i++) Rows.Items[Rows.Fixed + i] = loKeys[i].Key;
         Rows.Renumber();
      }

      private static int CompareValues(object a, object b)
      {
         if (a == null || a is DBNull) return b == null || b is DBNull ? 0 : -1;
         if (b == null || b is DBNull) return 1;
         if (a.GetType() == b.GetType() && a is IComparable ca) return ca.CompareTo(b);
         return string.Compare(a.ToString(), b.ToString(), StringComparison.CurrentCulture);
      }

      public void Copy()
      {
         string lsText = GetDataDisplay(moSelection.r1, moSelection.c1);
         if (string.IsNullOrEmpty(lsText)) Clipboard.Clear();
         else Clipboard.SetText(lsText);
      }

      /// <summary>The cell's text as drawn: through the column's DataMap, then its Format.</summary>
      internal string GetDataDisplay(int row, int col)
      {
         object loValue = GetData(row, col);
         Column c = Cols[col];
         if (row >= Rows.Fixed && c.DataMap != null && loValue != null && c.DataMap.Contains(loValue)) loValue = c.DataMap[loValue];
         if (loValue == null || loValue is DBNull) return "";
         if (row >= Rows.Fixed && !string.IsNullOrEmpty(c.Format) && loValue is IFormattable f) return f.ToString(c.Format, CultureInfo.CurrentCulture);
         return Convert.ToString(loValue, CultureInfo.CurrentCulture);
      }

      #endregion

      #region Sizes

      public void AutoSizeCols()
      {
         for (int i = 0; i < Cols.Count; i++) AutoSizeCol(i);
      }

      public void AutoSizeCol(int col)
      {
         using (Graphics g = CreateGraphics())
         {
            float lfWidth = 10;
            for (int r = 0; r < Rows.Count; r++)
            {
               foreach (string lsLine in GetDataDisplay(r, col).Split('\n'))
                  lfWidth = Math.Max(lfWidth, g.MeasureString(lsLine.TrimEnd('\r'), StyleOf(r, col).Font ?? Font).Width);
            }
            Cols[col].Width = (int)Math.Ceiling(lfWidth) + 6;
         }
         UpdateScrollBar();
      }

      public void AutoSizeRows()
      {
         for (int i = 0; i < Rows.Count; i++) AutoSizeRow(i);
      }

      public void AutoSizeRow(int row)
      {
         using (Graphics g = CreateGraphics())
         {
            float lfHeight = Font.Height;
            for (int c = 0; c < Cols.Count; c++)
            {
               CellStyle s = StyleOf(row, c);
               SizeF sz = s.WordWrap ? g.MeasureString(GetDataDisplay(row, c), s.Font ?? Font, Math.Max(1, Cols[c].WidthDisplay - 4))
                  : g.MeasureString(GetDataDisplay(row, c), s.Font ?? Font);
               lfHeight = Math.Max(lfHeight, sz.Height);
            }
            Rows[row].Height = (int)Math.Ceiling(lfHeight) + 4;
         }
         UpdateScrollBar();
      }

      /// <summary>The first scrolling row on screen.</summary>
      public int TopRow
      {
         get => Math.Max(Rows.Fixed, Math.Min(miTopRow, Rows.Count - 1));
         set
         {
            miTopRow = Math.Max(Rows.Fixed, value);
            if (moVScroll.Visible && miTopRow - Rows.Fixed <= moVScroll.Maximum) moVScroll.Value = miTopRow - Rows.Fixed;
            Invalidate();
         }
      }

      /// <summary>The last row that shows, even in part, below TopRow.</summary>
      public int BottomRow
      {
         get
         {
            int y = Rows.PositionOf(Rows.Fixed);
            for (int r = TopRow; r < Rows.Count; r++)
            {
               if (Rows[r].Visible) y += Rows[r].HeightDisplay;
               if (y >= ClientSize.Height) return r;
            }
            return Rows.Count - 1;
         }
      }

      public int LeftCol { get => Math.Max(Cols.Fixed, miLeftCol); set { miLeftCol = value; Invalidate(); } }

      private void UpdateScrollBar()
      {
         bool lbShow = (ScrollBars & ScrollBars.Vertical) != 0 && Rows.Count > 0 && Rows[Rows.Count - 1].Bottom > ClientSize.Height;
         moVScroll.Visible = lbShow;
         if (lbShow) moVScroll.Maximum = Math.Max(0, Rows.Count - Rows.Fixed - 1);
      }

      protected override void OnResize(EventArgs e)
      {
         UpdateScrollBar();
         base.OnResize(e);
      }

      protected override void OnMouseWheel(MouseEventArgs e)
      {
         TopRow = Math.Max(Rows.Fixed, Math.Min(Rows.Count - 1, TopRow - Math.Sign(e.Delta) * 3));
         base.OnMouseWheel(e);
      }

      #endregion

      #region Drawing

      internal CellStyle StyleOf(int row, int col)
      {
         Row r = Rows[row];
         Column c = Cols[col];
         if (r.CellStyles.TryGetValue(c, out CellStyle s)) return s;
         if (row < Rows.Fixed || col < Cols.Fixed) return Styles.Fixed;
         if (HighLight != HighLightEnum.Never && moSelection.r1 == row && moSelection.c1 == col && Focused) return Styles.Highlight;
         return r.Style ?? c.Style ?? ((row - Rows.Fixed) % 2 == 1 ? Styles.Alternate : Styles.Normal);
      }

      private TextAlignEnum AlignOf(int row, int col, CellStyle style)
      {
         Column c = Cols[col];
         TextAlignEnum? liAlign = row < Rows.Fixed ? c.TextAlignFixed : c.TextAlign;
         if (liAlign.HasValue && !style.HasAlign) return liAlign.Value;
         if (style.AnyAlign && style.TextAlign != TextAlignEnum.GeneralRight) return style.TextAlign;
         // General: numbers to the right, anything else to the left.
         object v = row >= Rows.Fixed ? GetData(row, col) : null;
         return v is string || v is bool || v == null ? TextAlignEnum.LeftCenter : TextAlignEnum.RightCenter;
      }

      private void DrawCell(Graphics g, int row, int col, Rectangle bounds)
      {
         CellStyle s = StyleOf(row, col);
         string lsText = GetDataDisplay(row, col);
         System.Action loDraw = () =>
         {
            using (SolidBrush b = new SolidBrush(s.BackColor)) g.FillRectangle(b, bounds);
            CellBorder loBorder = s.Border;
            if (loBorder.Style != BorderStyleEnum.None && loBorder.Width > 0)
            {
               using (Pen p = new Pen(loBorder.Color, loBorder.Width))
               {
                  if (loBorder.Direction != BorderDirEnum.Horizontal) g.DrawLine(p, bounds.Right - 1, bounds.Top, bounds.Right - 1, bounds.Bottom - 1);
                  if (loBorder.Direction != BorderDirEnum.Vertical) g.DrawLine(p, bounds.Left, bounds.Bottom - 1, bounds.Right - 1, bounds.Bottom - 1);
               }
            }
            TextAlignEnum liAlign = AlignOf(row, col, s);
            using (StringFormat f = new StringFormat())
            using (SolidBrush b = new SolidBrush(s.ForeColor))
            {
               string lsName = liAlign.ToString();
               f.Alignment = lsName.StartsWith("Left") ? StringAlignment.Near : lsName.StartsWith("Center") ? StringAlignment.Center : StringAlignment.Far;
               f.LineAlignment = lsName.EndsWith("Top") ? StringAlignment.Near : StringAlignment.Center;
               if (!s.WordWrap) f.FormatFlags = StringFormatFlags.NoWrap;
               f.Trimming = StringTrimming.EllipsisCharacter;
               g.DrawString(lsText, s.Font ?? Font, b, new RectangleF(bounds.X + 2, bounds.Y + 2, bounds.Width - 4, bounds.Height - 4), f);
            }
         };
         OwnerDrawCellEventArgs e = new OwnerDrawCellEventArgs(g, row, col, bounds, s, lsText, loDraw);
         if (DrawMode == DrawModeEnum.OwnerDraw) OwnerDrawCell?.Invoke(this, e);
         if (!e.Handled) loDraw();
      }

      /// <summary>
      /// Draws the given rows and columns next to each other from the origin, on g or else through
      /// draw, and returns the size used.
      /// </summary>
      private Size DrawCells(Graphics g, IList<int> rows, IList<int> cols, Point origin, Action<int, int, Rectangle> draw = null)
      {
         int y = origin.Y, x = origin.X;
         foreach (int r in rows)
         {
            if (!Rows[r].Visible) continue;
            x = origin.X;
            foreach (int c in cols)
            {
               if (!Cols[c].Visible) continue;
               if (g != null) DrawCell(g, r, c, new Rectangle(x, y, Cols[c].WidthDisplay, Rows[r].HeightDisplay));
               else draw?.Invoke(r, c, new Rectangle(x, y, Cols[c].WidthDisplay, Rows[r].HeightDisplay));
               x += Cols[c].WidthDisplay;
            }
            y += Rows[r].HeightDisplay;
         }
         if (rows.Count == 0) foreach (int c in cols) if (Cols[c].Visible) x += Cols[c].WidthDisplay;
         return new Size(x - origin.X, y - origin.Y);
      }

      private static List<int> Span(int from, int to)
      {
         List<int> loList = new List<int>();
         for (int i = from; i <= to; i++) loList.Add(i);
         return loList;
      }

      private List<int> WithFixed(int from, int to, int fixedCount)
      {
         List<int> loList = from >= fixedCount ? Span(0, fixedCount - 1) : new List<int>();
         loList.AddRange(Span(from, to));
         return loList;
      }

      protected override void OnPaint(PaintEventArgs e)
      {
         using (SolidBrush b = new SolidBrush(BackColor)) e.Graphics.FillRectangle(b, ClientRectangle);
         if (!Redraw || Rows.Count == 0 || Cols.Count == 0) return;
         DrawCells(e.Graphics, WithFixed(TopRow, Rows.Count - 1, Rows.Fixed), WithFixed(Math.Min(LeftCol, Cols.Count - 1), Cols.Count - 1, Cols.Fixed), Point.Empty);
         if (BorderStyle != Util.BaseControls.BorderStyleEnum.None)
            ControlPaint.DrawBorder(e.Graphics, ClientRectangle, SystemColors.ControlDark, ButtonBorderStyle.Solid);
      }

      /// <summary>
      /// Renders a cell range, with the fixed rows and columns before it, as a metafile. Its drawing
      /// is kept beside it for the PDF document, since not every platform plays metafiles back: on
      /// a page the cells' text stays text.
      /// </summary>
      public Image CreateImage(CellRange range)
      {
         List<int> laRows = WithFixed(range.TopRow, range.BottomRow, Rows.Fixed), laCols = WithFixed(range.LeftCol, range.RightCol, Cols.Fixed);
         Size loSize = DrawCells(null, laRows, laCols, Point.Empty);
         loSize = new Size(Math.Max(1, loSize.Width), Math.Max(1, loSize.Height));
         Metafile loMetafile;
         float lfDpi;
         using (Graphics g = CreateGraphics())
         {
            lfDpi = g.DpiY;
            IntPtr hdc = g.GetHdc();
            loMetafile = new Metafile(hdc, new Rectangle(Point.Empty, loSize), MetafileFrameUnit.Pixel, EmfType.EmfPlusDual);
            g.ReleaseHdc(hdc);
         }
         using (Graphics g = Graphics.FromImage(loMetafile)) DrawCells(g, laRows, laCols, Point.Empty);
         ImageCache.Add(loMetafile, loSize, x => DrawCells(null, laRows, laCols, Point.Empty, (r, c, bounds) => DrawCell(x, r, c, bounds, lfDpi)));
         return loMetafile;
      }

      /// <summary>Draws a cell on a PDF page as DrawCell draws it on screen, in pixels of the given resolution.</summary>
      private void DrawCell(XGraphics g, int row, int col, Rectangle bounds, float dpi)
      {
         CellStyle s = StyleOf(row, col);
         g.DrawRectangle(new XSolidBrush(C1PdfDocument.ToXColor(s.BackColor)), bounds.X, bounds.Y, bounds.Width, bounds.Height);
         CellBorder loBorder = s.Border;
         if (loBorder.Style != BorderStyleEnum.None && loBorder.Width > 0)
         {
            XPen p = new XPen(C1PdfDocument.ToXColor(loBorder.Color), loBorder.Width);
            if (loBorder.Direction != BorderDirEnum.Horizontal) g.DrawLine(p, bounds.Right - 1, bounds.Top, bounds.Right - 1, bounds.Bottom - 1);
            if (loBorder.Direction != BorderDirEnum.Vertical) g.DrawLine(p, bounds.Left, bounds.Bottom - 1, bounds.Right - 1, bounds.Bottom - 1);
         }
         string lsText = GetDataDisplay(row, col), lsAlign = AlignOf(row, col, s).ToString();
         if (string.IsNullOrEmpty(lsText)) return;
         XFont loFont = C1PdfDocument.ToXFont(s.Font ?? Font, dpi / 72.0);
         List<string> laLines = C1PdfDocument.WrapLines(lsText, loFont, s.WordWrap ? bounds.Width - 4 : 0, g);
         double lfLine = loFont.GetHeight(), y = lsAlign.EndsWith("Top") ? bounds.Y + 2 : bounds.Y + (bounds.Height - laLines.Count * lfLine) / 2;
         XStringFormat loFormat = new XStringFormat { Alignment = lsAlign.StartsWith("Left") ? XStringAlignment.Near : lsAlign.StartsWith("Center") ? XStringAlignment.Center : XStringAlignment.Far };
         XGraphicsState loState = g.Save();
         g.IntersectClip(new XRect(bounds.X, bounds.Y, bounds.Width, bounds.Height));
         foreach (string lsLine in laLines)
         {
            g.DrawString(lsLine, loFont, new XSolidBrush(C1PdfDocument.ToXColor(s.ForeColor)), new XRect(bounds.X + 2, y, bounds.Width - 4, lfLine), loFormat);
            y += lfLine;
         }
         g.Restore(loState);
      }

      #endregion

      #region Mouse

      protected override void OnMouseDown(MouseEventArgs e)
      {
         base.OnMouseDown(e);
         Focus();
         int liRow = HitRow(e.Y), liCol = HitCol(e.X);
         if (liRow < 0 || liCol < 0) return;
         if (liRow < Rows.Fixed && AllowSorting != AllowSortingEnum.None && e.Button == MouseButtons.Left)
         {
            bool lbAscending = !(Cols[liCol].UserData is SortFlags f && f == SortFlags.Ascending);
            Cols[liCol].UserData = lbAscending ? SortFlags.Ascending : SortFlags.Descending;
            Sort(lbAscending ? SortFlags.Ascending : SortFlags.Descending, liCol);
            return;
         }
         moSelection = GetCellRange(liRow, liCol);
         Invalidate();
      }

      private int HitRow(int y)
      {
         foreach (int r in WithFixed(TopRow, Rows.Count - 1, Rows.Fixed))
         {
            if (!Rows[r].Visible) continue;
            if (y < Rows[r].HeightDisplay) return r;
            y -= Rows[r].HeightDisplay;
         }
         return -1;
      }

      private int HitCol(int x)
      {
         foreach (int c in WithFixed(Math.Min(LeftCol, Cols.Count - 1), Cols.Count - 1, Cols.Fixed))
         {
            if (!Cols[c].Visible) continue;
            if (x < Cols[c].WidthDisplay) return c;
            x -= Cols[c].WidthDisplay;
         }
         return -1;
      }

      #endregion
   }
}
