// Stand-in for the ComponentOne C1FlexGrid control (C1.Win.C1FlexGrid): rows, columns, styles and
// ranges, written from the callers in this code base. C1FlexGrid.cs shows and renders them.
using System;
using System.Collections;
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing;

namespace C1.Win.C1FlexGrid.Util.BaseControls
{
   public enum BorderStyleEnum { None, FixedSingle, Fixed3D, Light3D }
}

namespace C1.Win.C1FlexGrid
{
   public enum CellStyleEnum { Normal, Alternate, Fixed, Highlight }
   public enum TextAlignEnum { LeftTop, LeftCenter, CenterTop, CenterCenter, RightTop, RightCenter, GeneralRight }
   public enum AllowDraggingEnum { None, Columns }
   public enum AllowSortingEnum { None, SingleColumn }
   public enum SelectionModeEnum { Default, Cell }
   public enum DrawModeEnum { Normal, OwnerDraw }
   public enum HighLightEnum { Always, Never }
   public enum BorderDirEnum { Both, Horizontal, Vertical }
   public enum BorderStyleEnum { None, Flat }
   public enum ShowSortPositionEnum { None, Top }

   [Flags]
   public enum ClearFlags { Content = 1, Style = 2, All = 3 }

   [Flags]
   public enum SortFlags { None = 0, Ascending = 1, Descending = 2 }

   public class CellBorder
   {
      public Color Color { get; set; } = Color.DarkGray;
      public BorderDirEnum Direction { get; set; }
      public BorderStyleEnum Style { get; set; } = BorderStyleEnum.Flat;
      public int Width { get; set; } = 1;
   }

   /// <summary>A property left unset is taken from the parent style (Normal).</summary>
   public class CellStyle
   {
      internal CellStyle Parent;
      private Color? moBack, moFore;
      private Font moFont;
      private TextAlignEnum? miAlign;
      private bool? mbWrap;
      private CellBorder moBorder;

      internal CellStyle(string name, CellStyle parent)
      {
         Name = name;
         Parent = parent;
      }

      public string Name { get; }
      public Color BackColor { get => moBack ?? Parent?.BackColor ?? SystemColors.Window; set => moBack = value; }
      public Color ForeColor { get => moFore ?? Parent?.ForeColor ?? SystemColors.WindowText; set => moFore = value; }
      public Font Font { get => moFont ?? Parent?.Font ?? System.Windows.Forms.Control.DefaultFont; set => moFont = value; }
      public TextAlignEnum TextAlign { get => miAlign ?? Parent?.TextAlign ?? TextAlignEnum.GeneralRight; set => miAlign = value; }
      public bool WordWrap { get => mbWrap ?? Parent?.WordWrap ?? false; set => mbWrap = value; }
      public CellBorder Border { get => moBorder ?? (moBorder = Parent == null ? new CellBorder() : Copy(Parent.Border)); }

      private static CellBorder Copy(CellBorder b) => new CellBorder { Color = b.Color, Direction = b.Direction, Style = b.Style, Width = b.Width };

      internal bool HasAlign => miAlign.HasValue;
      internal bool AnyAlign => miAlign.HasValue || (Parent?.AnyAlign ?? false);
   }

   public class CellStyleCollection
   {
      private readonly Dictionary<string, CellStyle> moStyles = new Dictionary<string, CellStyle>();

      internal CellStyleCollection()
      {
         Normal = new CellStyle("Normal", null);
         moStyles["Normal"] = Normal;
         moStyles["Alternate"] = new CellStyle("Alternate", Normal);
         moStyles["Fixed"] = new CellStyle("Fixed", Normal) { BackColor = SystemColors.Control };
         moStyles["Highlight"] = new CellStyle("Highlight", Normal) { BackColor = SystemColors.Highlight, ForeColor = SystemColors.HighlightText };
      }

      public CellStyle Normal { get; }
      public CellStyle Alternate => moStyles["Alternate"];
      public CellStyle Fixed => moStyles["Fixed"];
      public CellStyle Highlight => moStyles["Highlight"];
      public CellStyle this[CellStyleEnum style] => moStyles[style.ToString()];
      public CellStyle this[string name] => moStyles.TryGetValue(name, out CellStyle s) ? s : null;

      public CellStyle Add(string name)
      {
         CellStyle loStyle = new CellStyle(name, Normal);
         moStyles[name] = loStyle;
         return loStyle;
      }
   }

   public abstract class RowCol
   {
      internal C1FlexGrid Grid;
      private CellStyle moStyle;

      public int Index { get; internal set; }
      public bool Visible { get; set; } = true;
      public bool IsVisible => Visible;
      public object UserData { get; set; }
      public CellStyle Style { get => moStyle; set => moStyle = value; }
      public CellStyle StyleNew => moStyle ?? (moStyle = new CellStyle(null, Grid.Styles.Normal));
      /// <summary>The style this row or column is drawn with.</summary>
      public CellStyle StyleDisplay => StyleNew;
   }

   public class Row : RowCol
   {
      internal object DataItem;
      internal readonly Dictionary<Column, object> Data = new Dictionary<Column, object>();
      internal readonly Dictionary<Column, CellStyle> CellStyles = new Dictionary<Column, CellStyle>();

      public int Height { get; set; } = -1;
      public int HeightDisplay => Height >= 0 ? Height : Grid.Rows.DefaultSize;
      public int Top => Grid.Rows.PositionOf(Index);
      public int Bottom => Top + (Visible ? HeightDisplay : 0);
      public object DataSource => DataItem;
   }

   public class Column : RowCol
   {
      internal PropertyDescriptor Field;
      private string msCaption;

      public string Name { get; set; } = "";
      public string Caption { get => msCaption ?? Name; set => msCaption = value; }
      public IDictionary DataMap { get; set; }
      public string Format { get; set; } = "";
      public Type DataType { get; set; }
      public TextAlignEnum? TextAlign { get; set; }
      public TextAlignEnum? TextAlignFixed { get; set; }
      public int Width { get; set; } = -1;
      public int WidthDisplay => Width >= 0 ? Width : Grid.Cols.DefaultSize;
      public int Left => Grid.Cols.PositionOf(Index);
      public int Right => Left + (Visible ? WidthDisplay : 0);
      public bool AllowEditing { get; set; } = true;
   }

   /// <summary>Rows or columns of a grid, the fixed ones first.</summary>
   public abstract class RowColCollection<T> : IEnumerable<T> where T : RowCol, new()
   {
      internal readonly C1FlexGrid Grid;
      internal readonly List<T> Items = new List<T>();
      private int miFixed = 1;

      internal RowColCollection(C1FlexGrid grid) { Grid = grid; }

      public T this[int index] => Items[index];

      public int DefaultSize { get; set; }

      public int Count
      {
         get => Items.Count;
         set
         {
            while (Items.Count < value) Items.Add(new T { Grid = Grid });
            if (Items.Count > value) Items.RemoveRange(value, Items.Count - value);
            Renumber();
         }
      }

      /// <summary>Fixed items are added or removed at the front, so bound data stays in place.</summary>
      public int Fixed
      {
         get => miFixed;
         set
         {
            while (miFixed < value) { Items.Insert(0, new T { Grid = Grid }); miFixed++; }
            while (miFixed > value && Items.Count > 0) { Items.RemoveAt(0); miFixed--; }
            miFixed = value;
            Renumber();
         }
      }

      public T Add()
      {
         T loItem = new T { Grid = Grid };
         Items.Add(loItem);
         Renumber();
         return loItem;
      }

      public T Insert(int index)
      {
         T loItem = new T { Grid = Grid };
         Items.Insert(index, loItem);
         Renumber();
         return loItem;
      }

      public void Remove(int index)
      {
         Items.RemoveAt(index);
         Renumber();
      }

      internal void Renumber()
      {
         for (int i = 0; i < Items.Count; i++) Items[i].Index = i;
         Grid.Invalidate();
      }

      internal abstract int SizeOf(T item);

      internal int PositionOf(int index)
      {
         int liPosition = 0;
         for (int i = 0; i < index && i < Items.Count; i++) if (Items[i].Visible) liPosition += SizeOf(Items[i]);
         return liPosition;
      }

      public IEnumerator<T> GetEnumerator() => Items.GetEnumerator();
      IEnumerator IEnumerable.GetEnumerator() => Items.GetEnumerator();
   }

   public class RowCollection : RowColCollection<Row>
   {
      internal RowCollection(C1FlexGrid grid) : base(grid) { }
      internal override int SizeOf(Row item) => item.HeightDisplay;
   }

   public class ColumnCollection : RowColCollection<Column>
   {
      internal ColumnCollection(C1FlexGrid grid) : base(grid) { DefaultSize = 75; }
      internal override int SizeOf(Column item) => item.WidthDisplay;

      public Column this[string name]
      {
         get
         {
            foreach (Column c in Items) if (string.Equals(c.Name, name, StringComparison.OrdinalIgnoreCase)) return c;
            return null;
         }
      }
   }

   public struct CellRange
   {
      public int r1, c1, r2, c2;

      public int TopRow => Math.Min(r1, r2);
      public int BottomRow => Math.Max(r1, r2);
      public int LeftCol => Math.Min(c1, c2);
      public int RightCol => Math.Max(c1, c2);
      public bool IsSingleCell => r1 == r2 && c1 == c2;
   }

   public class OwnerDrawCellEventArgs : EventArgs
   {
      private readonly System.Action moDraw;

      internal OwnerDrawCellEventArgs(Graphics g, int row, int col, Rectangle bounds, CellStyle style, string text, System.Action draw)
      {
         Graphics = g; Row = row; Col = col; Bounds = bounds; Style = style; Text = text; moDraw = draw;
      }

      public Graphics Graphics { get; }
      public int Row { get; }
      public int Col { get; }
      public Rectangle Bounds { get; }
      public CellStyle Style { get; set; }
      public string Text { get; set; }
      public bool Handled { get; set; }

      /// <summary>Draws the cell now as the grid would, and marks it handled.</summary>
      public void DrawCell()
      {
         moDraw();
         Handled = true;
      }
   }

   public delegate void OwnerDrawCellEventHandler(object sender, OwnerDrawCellEventArgs e);
}
