// Stand-in for DevExpress.XtraGrid with its Views.Base, Views.Grid, Views.Grid.ViewInfo and
// Columns namespaces (see the README), written from the project's callers. A GridControl shows
// its GridView in a Windows Forms DataGridView: the view's columns, rows from the data source,
// row and cell events, RowCellStyle colours, custom-drawn headers and row indicators, merged
// cells and in-place editors made from the columns' (or CustomRowCellEdit's) repository items.
using System;
using System.Collections;
using System.Collections.Generic;
using System.ComponentModel;
using System.Data;
using System.Drawing;
using System.Globalization;
using System.Linq;
using System.Windows.Forms;
using DevExpress.Data;
using DevExpress.LookAndFeel;
using DevExpress.Utils;
using DevExpress.Utils.Drawing;
using DevExpress.XtraEditors;
using DevExpress.XtraEditors.Controls;
using DevExpress.XtraEditors.Repository;
using DevExpress.XtraGrid.Columns;
using DevExpress.XtraGrid.Views.Base;
using DevExpress.XtraGrid.Views.Grid;
using DevExpress.XtraGrid.Views.Grid.ViewInfo;

namespace DevExpress.XtraGrid
{
    public class ViewCollection : List<BaseView>
    {
        public new void AddRange(IEnumerable<BaseView> views) { foreach (var v in views) if (!Contains(v)) Add(v); }
    }

    /// <summary>Shows data through its main view; the rows come from DataSource.</summary>
    public class GridControl : UserControl, ISupportInitialize
    {
        public const int InvalidRowHandle = int.MinValue;

        internal readonly GridDataView Table = new GridDataView();
        internal readonly Label CaptionLabel = new Label { Dock = DockStyle.Top, Visible = false, TextAlign = ContentAlignment.MiddleCenter, Height = 22 };
        private object _dataSource;
        private BaseView _mainView;

        public GridControl()
        {
            Table.Dock = DockStyle.Fill;
            Controls.Add(Table);
            Controls.Add(CaptionLabel);
            Size = new Size(400, 200);
        }

        public event EventHandler DataSourceChanged;

        public RepositoryItemCollection RepositoryItems { get; } = new RepositoryItemCollection();
        public ViewCollection ViewCollection { get; } = new ViewCollection();
        public IList<BaseView> Views => _mainView == null ? (IList<BaseView>)new BaseView[0] : ViewCollection.Contains(_mainView) ? ViewCollection : new List<BaseView> { _mainView };
        public UserLookAndFeel LookAndFeel { get; } = new UserLookAndFeel();

        public BaseView MainView
        {
            get => _mainView;
            set
            {
                if (_mainView == value) return;
                _mainView?.Detach();
                _mainView = value;
                if (value != null)
                {
                    if (!ViewCollection.Contains(value)) ViewCollection.Add(value);
                    value.Attach(this);
                }
            }
        }

        public object DataSource
        {
            get => _dataSource;
            set
            {
                if (ReferenceEquals(_dataSource, value)) { _mainView?.RefreshData(); return; }
                _dataSource = value;
                if (_mainView == null) MainView = new GridView();
                _mainView.OnDataSourceChanged();
                DataSourceChanged?.Invoke(this, EventArgs.Empty);
            }
        }

        public void BeginUpdate() => _mainView?.BeginUpdate();
        public void EndUpdate() => _mainView?.EndUpdate();
        public void ForceInitialize() { }
        public void BeginInit() { }
        public void EndInit() => _mainView?.LayoutChanged();

        protected override void Dispose(bool disposing)
        {
            if (disposing) foreach (var v in ViewCollection.ToArray()) v.Dispose();
            base.Dispose(disposing);
        }
    }

    /// <summary>The DataGridView inside a GridControl; it double-buffers and never edits by itself.</summary>
    internal sealed class GridDataView : DataGridView
    {
        public GridDataView()
        {
            DoubleBuffered = true;
            AutoGenerateColumns = false;
            AllowUserToAddRows = false;
            AllowUserToDeleteRows = false;
            ReadOnly = true;
            SelectionMode = DataGridViewSelectionMode.FullRowSelect;
            RowHeadersWidth = 24;
            BackgroundColor = SystemColors.Window;
            BorderStyle = BorderStyle.None;
            EditMode = DataGridViewEditMode.EditProgrammatically;
            ColumnHeadersHeightSizeMode = DataGridViewColumnHeadersHeightSizeMode.AutoSize;
            DataError += (s, e) => e.ThrowException = false;
        }

        /// <summary>Enter and Escape typed into an open cell editor go to the editor, not to moving the current cell.</summary>
        protected override bool ProcessDialogKey(Keys keyData) => (keyData == Keys.Enter || keyData == Keys.Escape) && ContainsFocus && !Focused ? false : base.ProcessDialogKey(keyData);
    }
}

namespace DevExpress.XtraGrid.Columns
{
    public enum FixedStyle { None, Left, Right }

    public class OptionsColumn
    {
        internal event EventHandler Changed;
        private bool _allowEdit = true, _readOnly, _allowSort = true, _fixedWidth, _allowSize = true;
        public bool AllowEdit { get => _allowEdit; set { _allowEdit = value; Changed?.Invoke(this, EventArgs.Empty); } }
        public bool ReadOnly { get => _readOnly; set { _readOnly = value; Changed?.Invoke(this, EventArgs.Empty); } }
        public DefaultBoolean AllowMerge { get; set; } = DefaultBoolean.Default;
        public DefaultBoolean AllowSort { get => _allowSort ? DefaultBoolean.Default : DefaultBoolean.False; set { _allowSort = value != DefaultBoolean.False; Changed?.Invoke(this, EventArgs.Empty); } }
        public bool AllowSize { get => _allowSize; set { _allowSize = value; Changed?.Invoke(this, EventArgs.Empty); } }
        public bool FixedWidth { get => _fixedWidth; set { _fixedWidth = value; Changed?.Invoke(this, EventArgs.Empty); } }
        public bool ShowCaption { get; set; } = true;
        public DefaultBoolean AllowGroup { get; set; }
    }

    /// <summary>A column of a grid view: which field it shows, how, and whether it can be edited.</summary>
    public class GridColumn : Component
    {
        private string _caption = "", _fieldName = "";
        private int _visibleIndex = -1, _width = 75;
        private bool _visible;
        private RepositoryItem _columnEdit;
        private ColumnSortOrder _sortOrder;
        private FixedStyle _fixed;

        public GridColumn()
        {
            OptionsColumn.Changed += (s, e) => View?.LayoutChanged();
            AppearanceCell.Changed += (s, e) => View?.Invalidate();
            AppearanceHeader.Changed += (s, e) => View?.LayoutChanged();
        }

        public GridView View { get; internal set; }
        public string Name { get; set; } = "";
        public object Tag { get; set; }
        public string ToolTip { get; set; } = "";
        private int _minWidth = 20;
        public int MinWidth { get => _minWidth; set { _minWidth = value; View?.LayoutChanged(); } }
        internal int SortIndex { get; set; } = -1;
        public OptionsColumn OptionsColumn { get; } = new OptionsColumn();
        public FormatInfo DisplayFormat { get; } = new FormatInfo();
        public AppearanceObject AppearanceCell { get; } = new AppearanceObject();
        public AppearanceObject AppearanceHeader { get; } = new AppearanceObject();
        public ShowButtonModeEnum ShowButtonMode { get; set; }
        public int AbsoluteIndex => View?.Columns.IndexOf(this) ?? -1;
        public bool ReadOnly => OptionsColumn.ReadOnly;

        public string Caption { get => _caption; set { _caption = value ?? ""; View?.LayoutChanged(); } }
        public string FieldName { get => _fieldName; set { _fieldName = value ?? ""; View?.LayoutChanged(); } }
        internal string GetCaption() => string.IsNullOrEmpty(_caption) ? _fieldName : _caption;
        public int Width { get => _width; set { _width = value; View?.LayoutChanged(); } }
        public FixedStyle Fixed { get => _fixed; set { _fixed = value; View?.LayoutChanged(); } }
        public RepositoryItem ColumnEdit { get => _columnEdit; set { _columnEdit = value; View?.Invalidate(); } }

        public bool Visible
        {
            get => _visible;
            set
            {
                if (_visible == value) return;
                _visible = value;
                if (value && _visibleIndex < 0) _visibleIndex = View == null ? 0 : View.Columns.Count(c => c.Visible && c != this);
                if (!value) _visibleIndex = -1;
                View?.LayoutChanged();
            }
        }

        public int VisibleIndex
        {
            get => _visibleIndex;
            set { _visibleIndex = value; _visible = value >= 0; View?.LayoutChanged(); }
        }

        public ColumnSortOrder SortOrder
        {
            get => _sortOrder;
            set { _sortOrder = value; if (SortIndex < 0 && value != ColumnSortOrder.None) SortIndex = 0; View?.ApplySort(); }
        }

        internal ColumnSortOrder SortOrderNoted { set => _sortOrder = value; }
        internal int WidthNoted { set => _width = value; }

        /// <summary>Sizes the column to its widest text.</summary>
        public void BestFit() => View?.BestFitColumn(this);
        public override string ToString() => GetCaption();
    }

    public class GridColumnCollection : IEnumerable<GridColumn>
    {
        private readonly List<GridColumn> _list = new List<GridColumn>();
        private readonly GridView _view;
        internal GridColumnCollection(GridView view) { _view = view; }

        public int Count => _list.Count;
        public GridColumn this[int index] => _list[index];
        public GridColumn this[string fieldName] => ColumnByFieldName(fieldName) ?? ColumnByName(fieldName);
        internal GridColumn ColumnByFieldName(string fieldName) => _list.FirstOrDefault(c => string.Equals(c.FieldName, fieldName, StringComparison.OrdinalIgnoreCase));
        internal GridColumn ColumnByName(string name) => _list.FirstOrDefault(c => c.Name == name);
        public int IndexOf(GridColumn column) => _list.IndexOf(column);

        public void Add(GridColumn column)
        {
            if (_list.Contains(column)) return;
            column.View = _view;
            _list.Add(column);
            _view.LayoutChanged();
        }
        public void AddRange(GridColumn[] columns) { foreach (var c in columns) { c.View = _view; if (!_list.Contains(c)) _list.Add(c); } _view.LayoutChanged(); }
        public void Remove(GridColumn column) { if (_list.Remove(column)) { column.View = null; _view.LayoutChanged(); } }
        public void Clear() { foreach (var c in _list) c.View = null; _list.Clear(); _view.LayoutChanged(); }
        public IEnumerator<GridColumn> GetEnumerator() => _list.GetEnumerator();
        IEnumerator IEnumerable.GetEnumerator() => _list.GetEnumerator();
    }
}

namespace DevExpress.Data
{
    public delegate void OperationCompleted(object result);
}

namespace DevExpress.XtraGrid.Views.Base
{
    public enum ScrollVisibility { Auto, Always, Never }
    public enum ShowButtonModeEnum { Default, ShowAlways, ShowForFocusedRow, ShowForFocusedCell, ShowOnlyInEditor }

    public class FocusedRowChangedEventArgs : EventArgs
    {
        public FocusedRowChangedEventArgs(int prevFocusedRowHandle, int focusedRowHandle) { PrevFocusedRowHandle = prevFocusedRowHandle; FocusedRowHandle = focusedRowHandle; }
        public int PrevFocusedRowHandle { get; }
        public int FocusedRowHandle { get; }
    }

    public delegate void FocusedRowChangedEventHandler(object sender, FocusedRowChangedEventArgs e);

    public class CellValueChangedEventArgs : EventArgs
    {
        public CellValueChangedEventArgs(int rowHandle, GridColumn column, object value) { RowHandle = rowHandle; Column = column; Value = value; }
        public int RowHandle { get; }
        public GridColumn Column { get; }
        public object Value { get; }
    }

    public delegate void CellValueChangedEventHandler(object sender, CellValueChangedEventArgs e);

    public class ViewAppearances
    {
        public AppearanceObject Empty { get; } = new AppearanceObject();
        public AppearanceObject HeaderPanel { get; } = new AppearanceObject();
        public AppearanceObject ViewCaption { get; } = new AppearanceObject();
        public AppearanceObject Row { get; } = new AppearanceObject();
        public AppearanceObject EvenRow { get; } = new AppearanceObject();
    }

    public class ColumnViewOptionsBehavior
    {
        internal event EventHandler Changed;
        private bool _editable = true, _readOnly;
        public bool Editable { get => _editable; set { _editable = value; Changed?.Invoke(this, EventArgs.Empty); } }
        public bool ReadOnly { get => _readOnly; set { _readOnly = value; Changed?.Invoke(this, EventArgs.Empty); } }
        public bool AutoPopulateColumns { get; set; } = true;
        public EditorShowMode EditorShowMode { get; set; }
    }

    public class ColumnViewOptionsView
    {
        internal event EventHandler Changed;
        private bool _showIndicator = true, _showColumnHeaders = true, _columnAutoWidth = true, _showViewCaption, _allowCellMerge, _evenRow;
        private ShowButtonModeEnum _showButtonMode;
        public bool ShowIndicator { get => _showIndicator; set { _showIndicator = value; Changed?.Invoke(this, EventArgs.Empty); } }
        public bool ShowColumnHeaders { get => _showColumnHeaders; set { _showColumnHeaders = value; Changed?.Invoke(this, EventArgs.Empty); } }
        public bool ColumnAutoWidth { get => _columnAutoWidth; set { _columnAutoWidth = value; Changed?.Invoke(this, EventArgs.Empty); } }
        public bool ShowViewCaption { get => _showViewCaption; set { _showViewCaption = value; Changed?.Invoke(this, EventArgs.Empty); } }
        public bool AllowCellMerge { get => _allowCellMerge; set { _allowCellMerge = value; Changed?.Invoke(this, EventArgs.Empty); } }
        public bool EnableAppearanceEvenRow { get => _evenRow; set { _evenRow = value; Changed?.Invoke(this, EventArgs.Empty); } }
        public ShowButtonModeEnum ShowButtonMode { get => _showButtonMode; set { _showButtonMode = value; Changed?.Invoke(this, EventArgs.Empty); } }
        public bool ShowGroupPanel { get; set; } = true;
        public bool AllowHtmlDrawHeaders { get; set; }
    }

    public class ColumnViewOptionsSelection
    {
        internal event EventHandler Changed;
        private bool _multiSelect;
        public bool MultiSelect { get => _multiSelect; set { _multiSelect = value; Changed?.Invoke(this, EventArgs.Empty); } }
        public bool EnableAppearanceFocusedRow { get; set; } = true;
        public bool UseIndicatorForSelection { get; set; } = true;
    }

    public class ColumnViewOptionsCustomization
    {
        internal event EventHandler Changed;
        private bool _allowSort = true, _allowColumnResizing = true, _allowColumnMoving = true;
        public bool AllowSort { get => _allowSort; set { _allowSort = value; Changed?.Invoke(this, EventArgs.Empty); } }
        public bool AllowColumnResizing { get => _allowColumnResizing; set { _allowColumnResizing = value; Changed?.Invoke(this, EventArgs.Empty); } }
        public bool AllowColumnMoving { get => _allowColumnMoving; set { _allowColumnMoving = value; Changed?.Invoke(this, EventArgs.Empty); } }
        public bool AllowFilter { get; set; } = true;
        public bool AllowGroup { get; set; } = true;
        public bool AllowQuickHideColumns { get; set; } = true;
    }

    public class ColumnViewOptionsNavigation
    {
        public bool AutoFocusNewRow { get; set; }
        public bool AutoMoveRowFocus { get; set; } = true;
        public bool EnterMoveNextColumn { get; set; }
        public bool UseTabKey { get; set; } = true;
    }

    public class ColumnViewOptionsMenu
    {
        public bool EnableColumnMenu { get; set; } = true;
        public bool EnableFooterMenu { get; set; } = true;
        public bool EnableGroupPanelMenu { get; set; } = true;
    }

    public class ColumnViewOptionsFind { public bool AllowFindPanel { get; set; } = true; }
    public class ColumnViewOptionsHint { public bool ShowCellHints { get; set; } = true; }

    /// <summary>A view of a grid's data: the base of the grid view.</summary>
    public abstract class BaseView : Component, ISupportInitialize
    {
        public void BeginInit() => BeginUpdate();
        public void EndInit() => EndUpdate();
        public GridControl GridControl { get; set; }
        public string Name { get; set; } = "";
        public object Tag { get; set; }
        public ViewAppearances Appearance { get; } = new ViewAppearances();
        public abstract void RefreshData();
        public abstract void LayoutChanged();
        public abstract void Invalidate();
        internal abstract void Attach(GridControl grid);
        internal abstract void Detach();
        internal abstract void OnDataSourceChanged();
        public virtual void BeginUpdate() { }
        public virtual void EndUpdate() { }
        public virtual void BeginDataUpdate() => BeginUpdate();
        public virtual void EndDataUpdate() { EndUpdate(); RefreshData(); }
        public virtual object GetViewInfo() => null;
        public object DataSource => GridControl?.DataSource;
    }

    public abstract class ColumnView : BaseView
    {
        public ColumnViewOptionsBehavior OptionsBehavior { get; } = new ColumnViewOptionsBehavior();
        public ColumnViewOptionsView OptionsView { get; } = new ColumnViewOptionsView();
        public ColumnViewOptionsSelection OptionsSelection { get; } = new ColumnViewOptionsSelection();
        public ColumnViewOptionsCustomization OptionsCustomization { get; } = new ColumnViewOptionsCustomization();
        public ColumnViewOptionsNavigation OptionsNavigation { get; } = new ColumnViewOptionsNavigation();
        public ColumnViewOptionsMenu OptionsMenu { get; } = new ColumnViewOptionsMenu();
        public ColumnViewOptionsFind OptionsFind { get; } = new ColumnViewOptionsFind();
        public ColumnViewOptionsHint OptionsHint { get; } = new ColumnViewOptionsHint();
        public bool Editable => OptionsBehavior.Editable && !OptionsBehavior.ReadOnly;
    }
}

namespace DevExpress.XtraGrid.Views.Grid
{
    public enum GridMenuType { User, Summary, Column, Group, Row, AutoFilter }

    public class RowCellStyleEventArgs : EventArgs
    {
        public RowCellStyleEventArgs(int rowHandle, GridColumn column, AppearanceObject appearance, object cellValue) { RowHandle = rowHandle; Column = column; Appearance = appearance; CellValue = cellValue; }
        public int RowHandle { get; }
        public GridColumn Column { get; }
        public AppearanceObject Appearance { get; }
        public object CellValue { get; }
        public GridRowCellState State { get; internal set; }
    }

    [Flags] public enum GridRowCellState { Default = 0, Focused = 1, Selected = 2, FocusedCell = 4, GridFocused = 8, Dirty = 16 }

    public delegate void RowCellStyleEventHandler(object sender, RowCellStyleEventArgs e);

    public class CustomRowCellEditEventArgs : EventArgs
    {
        public CustomRowCellEditEventArgs(int rowHandle, GridColumn column, RepositoryItem item, object cellValue) { RowHandle = rowHandle; Column = column; RepositoryItem = item; CellValue = cellValue; }
        public int RowHandle { get; }
        public GridColumn Column { get; }
        public RepositoryItem RepositoryItem { get; set; }
        public object CellValue { get; }
    }

    public delegate void CustomRowCellEditEventHandler(object sender, CustomRowCellEditEventArgs e);

    public class CellMergeEventArgs : EventArgs
    {
        public CellMergeEventArgs(GridColumn column, int rowHandle1, int rowHandle2, object value1, object value2) { Column = column; RowHandle1 = rowHandle1; RowHandle2 = rowHandle2; CellValue1 = value1; CellValue2 = value2; }
        public GridColumn Column { get; }
        public int RowHandle1 { get; }
        public int RowHandle2 { get; }
        public object CellValue1 { get; }
        public object CellValue2 { get; }
        public bool Merge { get; set; }
        public bool Handled { get; set; }
    }

    public delegate void CellMergeEventHandler(object sender, CellMergeEventArgs e);

    public class CustomDrawEventArgs : EventArgs
    {
        internal CustomDrawEventArgs(Graphics graphics, Rectangle bounds) { Graphics = graphics; Bounds = bounds; }
        public Graphics Graphics { get; }
        public Rectangle Bounds { get; }
        public bool Handled { get; set; }
        public ObjectPainter Painter { get; } = new ObjectPainter();
        public AppearanceObject Appearance { get; } = new AppearanceObject();
    }

    public class ColumnHeaderCustomDrawEventArgs : CustomDrawEventArgs
    {
        internal ColumnHeaderCustomDrawEventArgs(Graphics graphics, Rectangle bounds, GridColumn column, HeaderObjectInfoArgs info) : base(graphics, bounds) { Column = column; Info = info; }
        public GridColumn Column { get; }
        public HeaderObjectInfoArgs Info { get; }
    }

    public delegate void ColumnHeaderCustomDrawEventHandler(object sender, ColumnHeaderCustomDrawEventArgs e);

    /// <summary>A row indicator cell being drawn: the text and image it shows.</summary>
    public class IndicatorObjectInfoArgs : ObjectInfoArgs
    {
        public bool IsRowIndicator { get; internal set; } = true;
        public string DisplayText { get; set; } = "";
        public int ImageIndex { get; set; } = -1;
        public AppearanceObject Appearance { get; } = new AppearanceObject();
    }

    public class RowIndicatorCustomDrawEventArgs : CustomDrawEventArgs
    {
        internal RowIndicatorCustomDrawEventArgs(Graphics graphics, Rectangle bounds, int rowHandle, IndicatorObjectInfoArgs info) : base(graphics, bounds) { RowHandle = rowHandle; Info = info; }
        public int RowHandle { get; }
        public IndicatorObjectInfoArgs Info { get; }
    }

    public delegate void RowIndicatorCustomDrawEventHandler(object sender, RowIndicatorCustomDrawEventArgs e);

    public class PopupMenuShowingEventArgs : EventArgs
    {
        public PopupMenuShowingEventArgs(GridMenuType menuType, Point point) { MenuType = menuType; Point = point; }
        public GridMenuType MenuType { get; }
        /// <summary>Where the mouse was, in the grid control's coordinates.</summary>
        public Point Point { get; }
    }

    public delegate void PopupMenuShowingEventHandler(object sender, PopupMenuShowingEventArgs e);

    public class GridColumnSortInfo
    {
        public GridColumnSortInfo(GridColumn column, ColumnSortOrder sortOrder) { Column = column; SortOrder = sortOrder; }
        public GridColumn Column { get; }
        public ColumnSortOrder SortOrder { get; }
    }

    public class GridColumnSortInfoCollection : List<GridColumnSortInfo> { }

    /// <summary>
    /// A table of rows and columns shown in the grid control's DataGridView. Row handles are row
    /// positions as shown. Cells are edited through in-place editors made from repository items.
    /// </summary>
    public class GridView : ColumnView
    {
        private GridDataView _dgv;
        private int _updates, _lastFocusedRow = GridControl.InvalidRowHandle;
        private bool _layoutPending, _binding, _posting;
        private BaseEdit _activeEditor;
        private int _editRow = GridControl.InvalidRowHandle;
        private GridColumn _editColumn;
        private DataRow _heldRow;
        private int _indicatorWidth = -1;
        private ScrollVisibility _horzScroll, _vertScroll;
        private string _viewCaption = "";
        private readonly ToolTip _errorTip = new ToolTip();

        public GridView()
        {
            Columns = new GridColumnCollection(this);
            OptionsBehavior.Changed += (s, e) => LayoutChanged();
            OptionsView.Changed += (s, e) => LayoutChanged();
            OptionsSelection.Changed += (s, e) => LayoutChanged();
            OptionsCustomization.Changed += (s, e) => LayoutChanged();
            Appearance.Empty.Changed += (s, e) => LayoutChanged();
            Appearance.HeaderPanel.Changed += (s, e) => LayoutChanged();
            Appearance.Row.Changed += (s, e) => LayoutChanged();
            Appearance.ViewCaption.Changed += (s, e) => LayoutChanged();
        }
        public GridView(GridControl grid) : this() { grid.MainView = this; }

        public event FocusedRowChangedEventHandler FocusedRowChanged;
        public event CellValueChangedEventHandler CellValueChanged;
        public event RowCellStyleEventHandler RowCellStyle;
        public event CustomRowCellEditEventHandler CustomRowCellEdit;
        public event CellMergeEventHandler CellMerge;
        public event ColumnHeaderCustomDrawEventHandler CustomDrawColumnHeader;
        public event RowIndicatorCustomDrawEventHandler CustomDrawRowIndicator;
        public event PopupMenuShowingEventHandler PopupMenuShowing;
        public event CancelEventHandler ShowingEditor;
        public event EventHandler HiddenEditor;
        public event BaseContainerValidateEditorEventHandler ValidatingEditor;
        public event EventHandler EndSorting;

        public GridColumnCollection Columns { get; }
        public GridColumnSortInfoCollection SortInfo
        {
            get
            {
                var c = new GridColumnSortInfoCollection();
                c.AddRange(SortedColumns.Select(col => new GridColumnSortInfo(col, col.SortOrder)));
                return c;
            }
        }
        public IList<GridColumn> SortedColumns => Columns.Where(c => c.SortOrder != ColumnSortOrder.None).OrderBy(c => c.SortIndex).ToList();
        public string GroupPanelText { get; set; } = "";
        public BorderStyles BorderStyle { get; set; }
        public bool FocusedRowModified { get; private set; }

        public string ViewCaption { get => _viewCaption; set { _viewCaption = value ?? ""; LayoutChanged(); } }
        public int IndicatorWidth { get => _indicatorWidth; set { _indicatorWidth = value; LayoutChanged(); } }
        public ScrollVisibility HorzScrollVisibility { get => _horzScroll; set { _horzScroll = value; LayoutChanged(); } }
        public ScrollVisibility VertScrollVisibility { get => _vertScroll; set { _vertScroll = value; LayoutChanged(); } }
        internal BaseEdit ActiveEditor => _activeEditor;

        #region attach and layout
        internal override void Attach(GridControl grid)
        {
            GridControl = grid;
            _dgv = grid.Table;
            _dgv.CellFormatting += Dgv_CellFormatting;
            _dgv.CellPainting += Dgv_CellPainting;
            _dgv.CurrentCellChanged += Dgv_CurrentCellChanged;
            _dgv.CellMouseClick += Dgv_CellMouseClick;
            _dgv.CellMouseDown += Dgv_CellMouseDown;
            _dgv.MouseUp += Dgv_MouseUp;
            _dgv.KeyDown += Dgv_KeyDown;
            _dgv.Sorted += Dgv_Sorted;
            _dgv.DataBindingComplete += Dgv_DataBindingComplete;
            _dgv.Scroll += Dgv_Scroll;
            LayoutChanged();
            if (grid.DataSource != null) OnDataSourceChanged();
        }

        internal override void Detach()
        {
            if (_dgv == null) return;
            HideEditor();
            _dgv.CellFormatting -= Dgv_CellFormatting;
            _dgv.CellPainting -= Dgv_CellPainting;
            _dgv.CurrentCellChanged -= Dgv_CurrentCellChanged;
            _dgv.CellMouseClick -= Dgv_CellMouseClick;
            _dgv.CellMouseDown -= Dgv_CellMouseDown;
            _dgv.MouseUp -= Dgv_MouseUp;
            _dgv.KeyDown -= Dgv_KeyDown;
            _dgv.Sorted -= Dgv_Sorted;
            _dgv.DataBindingComplete -= Dgv_DataBindingComplete;
            _dgv.Scroll -= Dgv_Scroll;
            _dgv = null;
            GridControl = null;
        }

        public override void BeginUpdate() => _updates++;
        public override void EndUpdate()
        {
            if (_updates > 0) _updates--;
            if (_updates == 0 && _layoutPending) ApplyLayout();
        }

        public override void LayoutChanged()
        {
            _layoutPending = true;
            if (_updates == 0) ApplyLayout();
        }

        public override void Invalidate() => _dgv?.Invalidate();

        internal override void OnDataSourceChanged()
        {
            if (_dgv == null) return;
            HideEditor();
            var source = GridControl.DataSource;
            if (Columns.Count == 0 && OptionsBehavior.AutoPopulateColumns && source != null) PopulateColumns();
            _binding = true;
            try
            {
                ApplyLayout();
                _dgv.DataSource = source is DataSet ds && ds.Tables.Count > 0 ? (object)ds.Tables[0] : source;
            }
            finally { _binding = false; }
            ApplySort();
            RaiseFocusedRowChanged();
        }

        /// <summary>Makes one column per field of the data source.</summary>
        public void PopulateColumns()
        {
            var source = GridControl?.DataSource;
            if (source == null) return;
            BeginUpdate();
            try
            {
                Columns.Clear();
                int i = 0;
                if (source is DataTable table || source is DataView dv && (table = dv.Table) != null)
                {
                    foreach (DataColumn dc in table.Columns)
                        Columns.Add(new GridColumn { FieldName = dc.ColumnName, Caption = dc.Caption, Name = "col" + dc.ColumnName, VisibleIndex = i++ });
                }
                else
                {
                    foreach (PropertyDescriptor pd in ListBindingHelper.GetListItemProperties(source))
                        if (pd.IsBrowsable)
                            Columns.Add(new GridColumn { FieldName = pd.Name, Caption = pd.DisplayName, Name = "col" + pd.Name, VisibleIndex = i++ });
                }
            }
            finally { EndUpdate(); }
        }

        private void ApplyLayout()
        {
            _layoutPending = false;
            if (_dgv == null) return;
            var grid = GridControl;
            grid.CaptionLabel.Visible = OptionsView.ShowViewCaption;
            grid.CaptionLabel.Text = _viewCaption;
            Appearance.ViewCaption.ApplyTo(grid.CaptionLabel);

            _dgv.RowHeadersVisible = OptionsView.ShowIndicator;
            if (_indicatorWidth > 0) _dgv.RowHeadersWidth = Math.Max(4, _indicatorWidth);
            _dgv.ColumnHeadersVisible = OptionsView.ShowColumnHeaders;
            _dgv.MultiSelect = OptionsSelection.MultiSelect;
            _dgv.AllowUserToResizeColumns = OptionsCustomization.AllowColumnResizing;
            _dgv.AllowUserToOrderColumns = OptionsCustomization.AllowColumnMoving;
            _dgv.AutoSizeColumnsMode = OptionsView.ColumnAutoWidth ? DataGridViewAutoSizeColumnsMode.Fill : DataGridViewAutoSizeColumnsMode.None;
            _dgv.ScrollBars = (HorzScrollVisibility == ScrollVisibility.Never ? ScrollBars.None : ScrollBars.Horizontal) | (VertScrollVisibility == ScrollVisibility.Never ? ScrollBars.None : ScrollBars.Vertical);
            _dgv.BorderStyle = BorderStyle == BorderStyles.NoBorder ? System.Windows.Forms.BorderStyle.None : System.Windows.Forms.BorderStyle.FixedSingle;
            _dgv.BackgroundColor = Appearance.Empty.BackColor.IsEmpty ? SystemColors.Window : Appearance.Empty.BackColor;
            _dgv.AlternatingRowsDefaultCellStyle.BackColor = OptionsView.EnableAppearanceEvenRow ? (Appearance.EvenRow.BackColor.IsEmpty ? Color.FromArgb(245, 245, 250) : Appearance.EvenRow.BackColor) : Color.Empty;
            if (Appearance.HeaderPanel.IsFontSet) _dgv.ColumnHeadersDefaultCellStyle.Font = Appearance.HeaderPanel.Font;
            if (Appearance.Row.IsFontSet) _dgv.DefaultCellStyle.Font = Appearance.Row.Font;
            _dgv.DefaultCellStyle.SelectionBackColor = OptionsSelection.EnableAppearanceFocusedRow ? SystemColors.Highlight : SystemColors.Window;
            _dgv.DefaultCellStyle.SelectionForeColor = OptionsSelection.EnableAppearanceFocusedRow ? SystemColors.HighlightText : SystemColors.ControlText;

            var wanted = Columns.Where(c => c.Visible).OrderBy(c => c.Fixed == FixedStyle.Left ? 0 : c.Fixed == FixedStyle.Right ? 2 : 1).ThenBy(c => c.VisibleIndex).ToList();
            bool same = _dgv.Columns.Count == wanted.Count && wanted.Select((c, i) => _dgv.Columns[i].Tag == c && _dgv.Columns[i].DataPropertyName == c.FieldName).All(x => x);
            if (!same)
            {
                HideEditor();
                _dgv.Columns.Clear();
                foreach (var col in wanted)
                    _dgv.Columns.Add(new DataGridViewTextBoxColumn { DataPropertyName = col.FieldName, Name = string.IsNullOrEmpty(col.Name) ? col.FieldName : col.Name, Tag = col, ReadOnly = true });
            }
            for (int i = 0; i < wanted.Count; i++)
            {
                var col = wanted[i];
                var dc = _dgv.Columns[i];
                dc.HeaderText = col.GetCaption();
                dc.ToolTipText = col.ToolTip;
                dc.Frozen = col.Fixed == FixedStyle.Left;
                dc.MinimumWidth = Math.Max(2, col.MinWidth);
                dc.SortMode = OptionsCustomization.AllowSort && col.OptionsColumn.AllowSort != DefaultBoolean.False ? DataGridViewColumnSortMode.Automatic : DataGridViewColumnSortMode.NotSortable;
                dc.Resizable = col.OptionsColumn.AllowSize && !col.OptionsColumn.FixedWidth ? DataGridViewTriState.True : DataGridViewTriState.False;
                if (!OptionsView.ColumnAutoWidth || col.OptionsColumn.FixedWidth) { dc.AutoSizeMode = DataGridViewAutoSizeColumnMode.None; dc.Width = Math.Max(dc.MinimumWidth, col.Width); }
                else { dc.AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill; dc.FillWeight = Math.Max(1, col.Width); }
                dc.DefaultCellStyle.Alignment = col.AppearanceCell.TextOptions.HAlignment == HorzAlignment.Default ? DataGridViewContentAlignment.MiddleLeft : col.AppearanceCell.TextOptions.ToGridAlignment();
                dc.HeaderCell.Style.Alignment = col.AppearanceHeader.TextOptions.HAlignment == HorzAlignment.Default ? DataGridViewContentAlignment.MiddleLeft : col.AppearanceHeader.TextOptions.ToGridAlignment();
                if (col.AppearanceHeader.IsFontSet) dc.HeaderCell.Style.Font = col.AppearanceHeader.Font;
                dc.HeaderCell.Style.WrapMode = col.AppearanceHeader.TextOptions.WordWrap == WordWrap.Wrap ? DataGridViewTriState.True : DataGridViewTriState.NotSet;
            }
            _dgv.Invalidate();
        }
        #endregion

        #region rows and values
        public int RowCount => _dgv?.Rows.Count ?? 0;
        internal bool IsValidRowHandle(int rowHandle) => rowHandle >= 0 && rowHandle < RowCount;

        internal object GetRow(int rowHandle) => IsValidRowHandle(rowHandle) ? _dgv.Rows[rowHandle].DataBoundItem : null;
        internal DataRow GetDataRow(int rowHandle) => (GetRow(rowHandle) as DataRowView)?.Row;
        internal object GetFocusedRow() => GetRow(FocusedRowHandle);
        public DataRow GetFocusedDataRow() => GetDataRow(FocusedRowHandle);

        private static PropertyDescriptor Property(object item, string fieldName)
        {
            if (item == null || string.IsNullOrEmpty(fieldName)) return null;
            var props = item is ICustomTypeDescriptor ctd ? ctd.GetProperties() : TypeDescriptor.GetProperties(item);
            return props.Find(fieldName, true);
        }

        public object GetRowCellValue(int rowHandle, GridColumn column) => column == null ? null : GetRowCellValue(rowHandle, column.FieldName);
        public object GetRowCellValue(int rowHandle, string fieldName)
        {
            var item = GetRow(rowHandle);
            return Property(item, fieldName)?.GetValue(item);
        }

        public void SetRowCellValue(int rowHandle, GridColumn column, object value) => SetRowCellValue(rowHandle, column?.FieldName, value);
        /// <summary>
        /// Writes the value into the row, converted to the field's type, and raises CellValueChanged.
        /// A data row is held in edit, so a sorted view keeps it where it is until UpdateCurrentRow
        /// or a move to another row posts it.
        /// </summary>
        public void SetRowCellValue(int rowHandle, string fieldName, object value)
        {
            var item = GetRow(rowHandle);
            var pd = Property(item, fieldName);
            if (pd == null || pd.IsReadOnly) return;
            var column = Columns.ColumnByFieldName(fieldName);
            value = ConvertTo(value, pd.PropertyType);
            if (item is DataRowView drv)
            {
                if (_heldRow != drv.Row) PostHeldRow();
                _heldRow = drv.Row;
                drv.Row.BeginEdit();
                drv.Row[fieldName] = value ?? DBNull.Value;
            }
            else pd.SetValue(item, value);
            if (rowHandle == FocusedRowHandle) FocusedRowModified = true;
            _dgv.InvalidateRow(rowHandle);
            CellValueChanged?.Invoke(this, new CellValueChangedEventArgs(rowHandle, column, value));
        }

        private static object ConvertTo(object value, Type type)
        {
            if (value == null || value == DBNull.Value) return type.IsValueType && Nullable.GetUnderlyingType(type) == null && type != typeof(object) ? Activator.CreateInstance(type) : null;
            var target = Nullable.GetUnderlyingType(type) ?? type;
            if (target == typeof(object) || target.IsInstanceOfType(value)) return value;
            if (target.IsEnum) return value is string s ? Enum.Parse(target, s) : Enum.ToObject(target, value);
            if (value is string text && text.Length == 0 && target.IsValueType) return Nullable.GetUnderlyingType(type) != null ? null : Activator.CreateInstance(target);
            return Convert.ChangeType(value, target, CultureInfo.CurrentCulture);
        }

        /// <summary>The first row whose field holds the value, or InvalidRowHandle.</summary>
        public int LocateByValue(string fieldName, object value)
        {
            for (int i = 0; i < RowCount; i++) if (ValuesEqual(GetRowCellValue(i, fieldName), value)) return i;
            return GridControl.InvalidRowHandle;
        }
        /// <summary>As above; the row is found at once, so the callback is called before it returns.</summary>
        public int LocateByValue(string fieldName, object value, OperationCompleted completed)
        {
            int row = LocateByValue(fieldName, value);
            completed?.Invoke(row);
            return row;
        }
        public int LocateByValue(int startRowHandle, GridColumn column, object value)
        {
            for (int i = Math.Max(0, startRowHandle); i < RowCount; i++) if (ValuesEqual(GetRowCellValue(i, column), value)) return i;
            return GridControl.InvalidRowHandle;
        }
        private static bool ValuesEqual(object a, object b)
        {
            if (Equals(a, b)) return true;
            if (a == null || b == null) return false;
            try { return Equals(Convert.ChangeType(b, a.GetType(), CultureInfo.InvariantCulture), a); } catch { return false; }
        }

        public void DeleteRow(int rowHandle)
        {
            var item = GetRow(rowHandle);
            if (item == null) return;
            if (item is DataRowView drv) drv.Delete();
            else if (ListBindingHelper.GetList(_dgv.DataSource) is IList list && !list.IsFixedSize && !list.IsReadOnly)
            {
                list.Remove(item);
                if (!(list is IBindingList)) RefreshData();
            }
        }

        public override void RefreshData()
        {
            if (_dgv?.DataSource == null) { _dgv?.Invalidate(); return; }
            int focused = FocusedRowHandle;
            if (_dgv.BindingContext[_dgv.DataSource] is CurrencyManager cm) cm.Refresh();
            if (IsValidRowHandle(focused)) FocusedRowHandle = focused;
            _dgv.Invalidate();
        }
        #endregion

        #region focus and selection
        // While an open editor's value is checked and saved, the focus stays on its cell, even when
        // a click elsewhere is what closes it.
        public int FocusedRowHandle
        {
            get => _posting ? _editRow : _dgv?.CurrentCell != null ? _dgv.CurrentCell.RowIndex : GridControl.InvalidRowHandle;
            set
            {
                if (_dgv == null || !IsValidRowHandle(value) || _dgv.Columns.Count == 0) return;
                int col = _dgv.CurrentCell?.ColumnIndex ?? FirstVisibleColumnIndex();
                if (col < 0 || !_dgv.Columns[col].Visible) col = FirstVisibleColumnIndex();
                if (col < 0) return;
                CloseEditor();
                _dgv.CurrentCell = _dgv[col, value];
                if (!OptionsSelection.MultiSelect) { _dgv.ClearSelection(); _dgv.Rows[value].Selected = true; }
            }
        }

        private int FirstVisibleColumnIndex() => _dgv.Columns.Cast<DataGridViewColumn>().Where(c => c.Visible).Select(c => c.Index).DefaultIfEmpty(-1).First();

        public GridColumn FocusedColumn
        {
            get => _posting ? _editColumn : _dgv?.CurrentCell == null ? null : _dgv.Columns[_dgv.CurrentCell.ColumnIndex].Tag as GridColumn;
            set
            {
                if (_dgv == null || value == null) return;
                var dc = _dgv.Columns.Cast<DataGridViewColumn>().FirstOrDefault(c => c.Tag == value);
                if (dc == null) return;
                int row = IsValidRowHandle(FocusedRowHandle) ? FocusedRowHandle : (RowCount > 0 ? 0 : -1);
                if (row >= 0) _dgv.CurrentCell = _dgv[dc.Index, row];
            }
        }

        public int TopRowIndex
        {
            get => _dgv?.FirstDisplayedScrollingRowIndex ?? 0;
            set { if (IsValidRowHandle(value)) _dgv.FirstDisplayedScrollingRowIndex = value; }
        }

        public void MakeRowVisible(int rowHandle) => MakeRowVisible(rowHandle, false);
        public void MakeRowVisible(int rowHandle, bool invalidate)
        {
            if (!IsValidRowHandle(rowHandle) || _dgv.Rows[rowHandle].Displayed) return;
            try { _dgv.FirstDisplayedScrollingRowIndex = rowHandle; } catch (InvalidOperationException) { }
        }

        public void MoveLast() => FocusedRowHandle = RowCount - 1;

        public int SelectedRowsCount => _dgv == null ? 0 : OptionsSelection.MultiSelect ? _dgv.SelectedRows.Count : (IsValidRowHandle(FocusedRowHandle) ? 1 : 0);
        public int[] GetSelectedRows()
        {
            if (_dgv == null) return new int[0];
            if (!OptionsSelection.MultiSelect) return IsValidRowHandle(FocusedRowHandle) ? new[] { FocusedRowHandle } : new int[0];
            return _dgv.SelectedRows.Cast<DataGridViewRow>().Select(r => r.Index).OrderBy(i => i).ToArray();
        }
        public void SelectRow(int rowHandle) { if (IsValidRowHandle(rowHandle)) _dgv.Rows[rowHandle].Selected = true; }
        internal bool IsRowSelected(int rowHandle) => IsValidRowHandle(rowHandle) && _dgv.Rows[rowHandle].Selected;

        private void RaiseFocusedRowChanged()
        {
            int now = FocusedRowHandle;
            if (now == _lastFocusedRow) return;
            if (_heldRow != null && GetDataRow(now) != _heldRow) PostHeldRow();
            int prev = _lastFocusedRow;
            _lastFocusedRow = now;
            FocusedRowModified = false;
            FocusedRowChanged?.Invoke(this, new FocusedRowChangedEventArgs(prev, now));
        }
        #endregion

        #region sorting and sizing
        internal void ApplySort()
        {
            if (_dgv?.DataSource == null || _updates > 0) return;
            var sorted = SortedColumns;
            var list = ListBindingHelper.GetList(_dgv.DataSource);
            if (list is DataView view)
                view.Sort = string.Join(",", sorted.Select(c => "[" + c.FieldName + "]" + (c.SortOrder == ColumnSortOrder.Descending ? " DESC" : " ASC")));
            else if (list is IBindingList bl && bl.SupportsSorting && sorted.Count > 0)
            {
                var pd = ListBindingHelper.GetListItemProperties(_dgv.DataSource).Find(sorted[0].FieldName, true);
                if (pd != null) bl.ApplySort(pd, sorted[0].SortOrder == ColumnSortOrder.Descending ? ListSortDirection.Descending : ListSortDirection.Ascending);
            }
            _dgv.Invalidate();
            if (sorted.Count > 0) EndSorting?.Invoke(this, EventArgs.Empty);
        }

        private void Dgv_Sorted(object sender, EventArgs e)
        {
            var dc = _dgv.SortedColumn;
            foreach (var c in Columns) { c.SortIndex = -1; }
            if (dc?.Tag is GridColumn col)
            {
                col.SortIndex = 0;
                // The grid has sorted already, so the columns only take note.
                foreach (var other in Columns) other.SortOrderNoted = ColumnSortOrder.None;
                col.SortOrderNoted = _dgv.SortOrder == System.Windows.Forms.SortOrder.Descending ? ColumnSortOrder.Descending : ColumnSortOrder.Ascending;
            }
            EndSorting?.Invoke(this, EventArgs.Empty);
        }

        public void BestFitColumns()
        {
            if (_dgv == null) return;
            foreach (DataGridViewColumn dc in _dgv.Columns) BestFit(dc);
        }

        internal void BestFitColumn(GridColumn column)
        {
            var dc = _dgv?.Columns.Cast<DataGridViewColumn>().FirstOrDefault(c => c.Tag == column);
            if (dc != null) BestFit(dc);
        }

        private void BestFit(DataGridViewColumn dc)
        {
            // A list that tells no changes may have lost items since it was bound: their rows go
            // first, so that only the rows the data source holds are measured.
            if (ListBindingHelper.GetList(_dgv.DataSource) is IList list && list.Count < _dgv.Rows.Count) RefreshData();
            int width = TextRenderer.MeasureText(dc.HeaderText, _dgv.ColumnHeadersDefaultCellStyle.Font ?? _dgv.Font).Width + 16;
            var col = dc.Tag as GridColumn;
            for (int r = 0; r < Math.Min(RowCount, 1000); r++)
                width = Math.Max(width, TextRenderer.MeasureText(DisplayText(r, col, GetRowCellValue(r, col)), _dgv.Font).Width + 12);
            width = Math.Max(width, dc.MinimumWidth);
            if (col != null) col.WidthNoted = width;
            if (dc.AutoSizeMode == DataGridViewAutoSizeColumnMode.Fill) dc.FillWeight = width;
            else dc.Width = width;
        }
        #endregion

        #region drawing
        /// <summary>The editor of a cell: CustomRowCellEdit's choice, else the column's.</summary>
        internal RepositoryItem GetRowCellRepositoryItem(int rowHandle, GridColumn column)
        {
            if (column == null) return null;
            var e = new CustomRowCellEditEventArgs(rowHandle, column, column.ColumnEdit, GetRowCellValue(rowHandle, column));
            CustomRowCellEdit?.Invoke(this, e);
            return e.RepositoryItem;
        }

        private string DisplayText(int rowHandle, GridColumn column, object value)
        {
            if (column == null) return Convert.ToString(value);
            var item = GetRowCellRepositoryItem(rowHandle, column);
            string text;
            if (item is RepositoryItemCheckEdit) text = "";
            else if (item != null && !(item.GetType() == typeof(RepositoryItemTextEdit) || item.GetType() == typeof(RepositoryItem)) && column.DisplayFormat.FormatType == FormatType.None) text = item.GetDisplayText(value);
            else if (column.DisplayFormat.FormatType != FormatType.None) text = column.DisplayFormat.GetDisplayText(value);
            else if (item != null && item.DisplayFormat.FormatType != FormatType.None) text = item.DisplayFormat.GetDisplayText(value);
            else text = value == null || value == DBNull.Value ? "" : Convert.ToString(value, CultureInfo.CurrentCulture);
            return text;
        }

        private void Dgv_CellFormatting(object sender, DataGridViewCellFormattingEventArgs e)
        {
            if (_binding || e.RowIndex < 0 || e.ColumnIndex < 0) return;
            var column = _dgv.Columns[e.ColumnIndex].Tag as GridColumn;
            if (column == null) return;
            object value = GetRowCellValue(e.RowIndex, column);
            e.Value = DisplayText(e.RowIndex, column, value);
            e.FormattingApplied = true;
            var item = GetRowCellRepositoryItem(e.RowIndex, column);
            if (item is RepositoryItemHyperLinkEdit link) e.CellStyle.ForeColor = link.Appearance.ForeColor.IsEmpty ? link.LinkColor : link.Appearance.ForeColor;

            var appearance = new AppearanceObject();
            appearance.Assign(column.AppearanceCell);
            if (!Appearance.Row.BackColor.IsEmpty) appearance.BackColor = Appearance.Row.BackColor;
            if (RowCellStyle != null)
            {
                var args = new RowCellStyleEventArgs(e.RowIndex, column, appearance, value);
                if (_dgv.Rows[e.RowIndex].Selected) args.State |= GridRowCellState.Selected;
                if (e.RowIndex == FocusedRowHandle) args.State |= GridRowCellState.Focused;
                RowCellStyle(this, args);
            }
            if (!appearance.BackColor.IsEmpty) { e.CellStyle.BackColor = appearance.BackColor; if (!OptionsSelection.EnableAppearanceFocusedRow) e.CellStyle.SelectionBackColor = appearance.BackColor; }
            if (!appearance.ForeColor.IsEmpty) { e.CellStyle.ForeColor = appearance.ForeColor; if (!OptionsSelection.EnableAppearanceFocusedRow) e.CellStyle.SelectionForeColor = appearance.ForeColor; }
            if (appearance.IsFontSet) e.CellStyle.Font = appearance.Font;
            if (appearance.TextOptions.HAlignment != HorzAlignment.Default) e.CellStyle.Alignment = appearance.TextOptions.ToGridAlignment();
        }

        private bool MergeWith(GridColumn column, int row1, int row2)
        {
            if (!OptionsView.AllowCellMerge || column.OptionsColumn.AllowMerge == DefaultBoolean.False) return false;
            if (!IsValidRowHandle(row1) || !IsValidRowHandle(row2)) return false;
            object v1 = GetRowCellValue(row1, column), v2 = GetRowCellValue(row2, column);
            var e = new CellMergeEventArgs(column, row1, row2, v1, v2);
            CellMerge?.Invoke(this, e);
            return e.Handled ? e.Merge : Equals(v1, v2);
        }

        private void Dgv_CellPainting(object sender, DataGridViewCellPaintingEventArgs e)
        {
            if (e.RowIndex == -1 && e.ColumnIndex >= 0) PaintHeader(e);
            else if (e.ColumnIndex == -1 && e.RowIndex >= 0) PaintIndicator(e);
            else if (e.RowIndex >= 0 && e.ColumnIndex >= 0) PaintCell(e);
        }

        private void PaintHeader(DataGridViewCellPaintingEventArgs e)
        {
            var column = _dgv.Columns[e.ColumnIndex].Tag as GridColumn;
            if (column == null || CustomDrawColumnHeader == null) return;
            var info = new HeaderObjectInfoArgs { Caption = column.GetCaption(), Bounds = e.CellBounds, Graphics = e.Graphics };
            if (column.SortOrder != ColumnSortOrder.None) info.InnerElements.Add(new DrawElementInfo(new SortedShapeObjectInfoArgs { Ascending = column.SortOrder }));
            var args = new ColumnHeaderCustomDrawEventArgs(e.Graphics, e.CellBounds, column, info);
            args.Painter.CalcObjectBounds(info);
            CustomDrawColumnHeader(this, args);
            if (args.Handled) { e.Handled = true; return; }
            // Drawn here so that glyphs removed by the handler stay removed.
            e.PaintBackground(e.ClipBounds, false);
            var rect = info.CaptionRect.IsEmpty ? e.CellBounds : info.CaptionRect;
            TextRenderer.DrawText(e.Graphics, info.Caption, e.CellStyle.Font ?? _dgv.Font, rect, e.CellStyle.ForeColor, TextFormatFlags.VerticalCenter | TextFormatFlags.Left | TextFormatFlags.WordBreak);
            var sort = info.InnerElements.Select(i => i.ElementInfo).OfType<SortedShapeObjectInfoArgs>().FirstOrDefault();
            if (sort != null)
            {
                int x = e.CellBounds.Right - 10, y = e.CellBounds.Top + e.CellBounds.Height / 2;
                var pts = sort.Ascending == ColumnSortOrder.Descending ? new[] { new Point(x - 4, y - 2), new Point(x + 4, y - 2), new Point(x, y + 2) } : new[] { new Point(x - 4, y + 2), new Point(x + 4, y + 2), new Point(x, y - 2) };
                e.Graphics.FillPolygon(Brushes.Gray, pts);
            }
            e.Handled = true;
        }

        private void PaintIndicator(DataGridViewCellPaintingEventArgs e)
        {
            if (CustomDrawRowIndicator == null) return;
            var info = new IndicatorObjectInfoArgs { Bounds = e.CellBounds, Graphics = e.Graphics, ImageIndex = e.RowIndex == FocusedRowHandle ? 0 : -1 };
            var args = new RowIndicatorCustomDrawEventArgs(e.Graphics, e.CellBounds, e.RowIndex, info);
            CustomDrawRowIndicator(this, args);
            if (args.Handled) { e.Handled = true; return; }
            e.PaintBackground(e.ClipBounds, false);
            if (info.ImageIndex >= 0) e.PaintContent(e.ClipBounds);
            var flags = TextFormatFlags.VerticalCenter | (info.Appearance.TextOptions.HAlignment == HorzAlignment.Far ? TextFormatFlags.Right : info.Appearance.TextOptions.HAlignment == HorzAlignment.Center ? TextFormatFlags.HorizontalCenter : TextFormatFlags.Left);
            var rect = Rectangle.Inflate(e.CellBounds, -3, 0);
            TextRenderer.DrawText(e.Graphics, info.DisplayText, e.CellStyle.Font ?? _dgv.Font, rect, e.CellStyle.ForeColor, flags);
            e.Handled = true;
        }

        private void PaintCell(DataGridViewCellPaintingEventArgs e)
        {
            var column = _dgv.Columns[e.ColumnIndex].Tag as GridColumn;
            if (column == null) return;
            var item = GetRowCellRepositoryItem(e.RowIndex, column);
            bool mergeUp = OptionsView.AllowCellMerge && MergeWith(column, e.RowIndex - 1, e.RowIndex);
            bool mergeDown = OptionsView.AllowCellMerge && MergeWith(column, e.RowIndex, e.RowIndex + 1);
            if (!(item is RepositoryItemCheckEdit) && !mergeUp && !mergeDown) return;

            bool selected = (e.State & DataGridViewElementStates.Selected) != 0;
            using (var back = new SolidBrush(selected ? e.CellStyle.SelectionBackColor : e.CellStyle.BackColor)) e.Graphics.FillRectangle(back, e.CellBounds);
            if (!mergeUp)
            {
                if (item is RepositoryItemCheckEdit check)
                {
                    bool on = GetRowCellValue(e.RowIndex, column) is bool b && b;
                    var box = new Rectangle(e.CellBounds.X + 3, e.CellBounds.Y + (e.CellBounds.Height - 13) / 2, 13, 13);
                    if (check.GlyphAlignment == HorzAlignment.Center || string.IsNullOrEmpty(check.Caption) && check.GlyphAlignment == HorzAlignment.Default) box.X = e.CellBounds.X + (e.CellBounds.Width - 13) / 2;
                    ControlPaint.DrawCheckBox(e.Graphics, box, on ? ButtonState.Checked | ButtonState.Flat : ButtonState.Normal | ButtonState.Flat);
                    if (!string.IsNullOrEmpty(check.Caption))
                        TextRenderer.DrawText(e.Graphics, check.Caption, e.CellStyle.Font ?? _dgv.Font, new Rectangle(box.Right + 3, e.CellBounds.Y, e.CellBounds.Right - box.Right - 3, e.CellBounds.Height), selected ? e.CellStyle.SelectionForeColor : e.CellStyle.ForeColor, TextFormatFlags.VerticalCenter | TextFormatFlags.Left | TextFormatFlags.EndEllipsis);
                }
                else e.PaintContent(e.ClipBounds);
            }
            using (var pen = new Pen(_dgv.GridColor))
            {
                e.Graphics.DrawLine(pen, e.CellBounds.Right - 1, e.CellBounds.Top, e.CellBounds.Right - 1, e.CellBounds.Bottom - 1);
                if (!mergeDown) e.Graphics.DrawLine(pen, e.CellBounds.Left, e.CellBounds.Bottom - 1, e.CellBounds.Right - 1, e.CellBounds.Bottom - 1);
            }
            e.Handled = true;
        }

        public override object GetViewInfo() => new GridViewInfo(this);
        internal DataGridView Table => _dgv;
        #endregion

        #region hit testing and menus
        public GridHitInfo CalcHitInfo(Point point)
        {
            var hit = new GridHitInfo();
            if (_dgv == null) return hit;
            var p = _dgv.PointToClient(GridControl.PointToScreen(point));
            var h = _dgv.HitTest(p.X, p.Y);
            hit.RowHandle = h.RowIndex >= 0 ? h.RowIndex : GridControl.InvalidRowHandle;
            hit.Column = h.ColumnIndex >= 0 ? _dgv.Columns[h.ColumnIndex].Tag as GridColumn : null;
            hit.HitTest = h.Type == DataGridViewHitTestType.Cell ? GridHitTest.RowCell : h.Type == DataGridViewHitTestType.ColumnHeader ? GridHitTest.Column : h.Type == DataGridViewHitTestType.RowHeader ? GridHitTest.RowIndicator : GridHitTest.EmptyRow;
            return hit;
        }

        private void Dgv_MouseUp(object sender, MouseEventArgs e)
        {
            if (e.Button != MouseButtons.Right) return;
            var gridPoint = GridControl.PointToClient(_dgv.PointToScreen(e.Location));
            var hit = CalcHitInfo(gridPoint);
            if (hit.InRow && !IsRowSelected(hit.RowHandle))
            {
                FocusedRowHandle = hit.RowHandle;
                if (OptionsSelection.MultiSelect) { _dgv.ClearSelection(); SelectRow(hit.RowHandle); }
            }
            var type = hit.InRow ? GridMenuType.Row : hit.InColumn ? GridMenuType.Column : GridMenuType.User;
            PopupMenuShowing?.Invoke(this, new PopupMenuShowingEventArgs(type, gridPoint));
        }

        private void Dgv_CurrentCellChanged(object sender, EventArgs e)
        {
            if (_binding) return;
            RaiseFocusedRowChanged();
        }
        private void Dgv_DataBindingComplete(object sender, DataGridViewBindingCompleteEventArgs e)
        {
            if (!_binding) RaiseFocusedRowChanged();
        }
        private void Dgv_Scroll(object sender, ScrollEventArgs e) => CloseEditor();
        #endregion

        #region editing
        private bool CanEdit(GridColumn column) => Editable && column != null && column.OptionsColumn.AllowEdit && !column.OptionsColumn.ReadOnly;

        private void Dgv_CellMouseDown(object sender, DataGridViewCellMouseEventArgs e)
        {
            if (_activeEditor != null && (e.RowIndex != _editRow || e.ColumnIndex < 0 || _dgv.Columns[e.ColumnIndex].Tag != _editColumn)) CloseEditor();
        }

        private void Dgv_CellMouseClick(object sender, DataGridViewCellMouseEventArgs e)
        {
            if (e.Button != MouseButtons.Left || e.RowIndex < 0 || e.ColumnIndex < 0) return;
            if (_dgv.Columns[e.ColumnIndex].Tag is GridColumn column && CanEdit(column)) ShowEditor();
        }

        private void Dgv_KeyDown(object sender, KeyEventArgs e)
        {
            if (e.KeyCode == Keys.F2 || e.KeyCode == Keys.Enter && _activeEditor == null) { ShowEditor(); e.Handled = true; }
            else if (e.KeyCode == Keys.Space && FocusedColumn != null && GetRowCellRepositoryItem(FocusedRowHandle, FocusedColumn) is RepositoryItemCheckEdit) { ShowEditor(); e.Handled = true; }
        }

        /// <summary>
        /// Opens the focused cell's editor over the cell, after ShowingEditor. A check box toggles
        /// at once and a single-click link opens at once, as a user expects from one click.
        /// </summary>
        internal void ShowEditor()
        {
            if (_dgv == null || _posting) return;
            int row = FocusedRowHandle;
            var column = FocusedColumn;
            if (!IsValidRowHandle(row) || !CanEdit(column)) return;
            if (_activeEditor != null) { if (row == _editRow && column == _editColumn) return; CloseEditor(); if (_activeEditor != null) return; }
            var cancel = new CancelEventArgs();
            ShowingEditor?.Invoke(this, cancel);
            if (cancel.Cancel) return;

            object value = GetRowCellValue(row, column);
            var item = GetRowCellRepositoryItem(row, column);
            if (item == null) item = value is bool ? (RepositoryItem)new RepositoryItemCheckEdit() : new RepositoryItemTextEdit();
            var editor = item.CreateEditor();
            editor.Tag = item;
            editor.EditValue = value is DBNull ? null : value;
            editor.IsModified = false;
            var dc = _dgv.Columns.Cast<DataGridViewColumn>().First(c => c.Tag == column);
            var rect = _dgv.GetCellDisplayRectangle(dc.Index, row, false);
            editor.Bounds = rect;
            editor.BackColor = SystemColors.Window;
            _activeEditor = editor;
            _editRow = row;
            _editColumn = column;
            _dgv.Controls.Add(editor);
            editor.KeyDown += Editor_KeyDown;
            editor.Leave += (s, a) => { if (_activeEditor == editor) CloseEditor(); };
            editor.Focus();

            if (editor is CheckEdit check) check.Checked = !check.Checked;
            else if (editor is HyperLinkEdit link && ((RepositoryItemHyperLinkEdit)item).SingleClick) link.PerformOpenLink();
            else if (editor is PopupBaseEdit popup) popup.ShowPopup();
            else editor.SelectAll();
        }

        private void Editor_KeyDown(object sender, KeyEventArgs e)
        {
            if (e.KeyCode == Keys.Enter) { CloseEditor(); _dgv.Focus(); e.Handled = true; }
            else if (e.KeyCode == Keys.Escape) { HideEditor(); _dgv.Focus(); e.Handled = true; }
        }

        /// <summary>Saves the open editor's value into the row, after ValidatingEditor; false if it was refused.</summary>
        public bool PostEditor()
        {
            if (_activeEditor == null || _posting) return true;
            if (!_activeEditor.IsModified) return true;
            _posting = true;
            try
            {
                var args = new BaseContainerValidateEditorEventArgs(_activeEditor.EditValue);
                ValidatingEditor?.Invoke(this, args);
                if (!args.Valid)
                {
                    _errorTip.Show(string.IsNullOrEmpty(args.ErrorText) ? "Invalid value" : args.ErrorText, _activeEditor, 0, _activeEditor.Height, 3000);
                    return false;
                }
                try { SetRowCellValue(_editRow, _editColumn, args.Value); }
                catch (Exception ex) when (ex is FormatException || ex is InvalidCastException || ex is OverflowException || ex is ArgumentException)
                {
                    _errorTip.Show(ex.Message, _activeEditor, 0, _activeEditor.Height, 3000);
                    return false;
                }
                // A CellValueChanged handler that reloads the grid has closed the editor already.
                if (_activeEditor != null) _activeEditor.IsModified = false;
                return true;
            }
            finally { _posting = false; }
        }

        /// <summary>Saves and closes the open editor; it stays open if its value was refused.</summary>
        public void CloseEditor()
        {
            if (_activeEditor == null) return;
            if (PostEditor()) HideEditor();
        }

        /// <summary>Closes the open editor without saving.</summary>
        internal void HideEditor()
        {
            var editor = _activeEditor;
            if (editor == null) return;
            _activeEditor = null;
            _editColumn = null;
            _editRow = GridControl.InvalidRowHandle;
            _dgv?.Controls.Remove(editor);
            editor.Dispose();
            HiddenEditor?.Invoke(this, EventArgs.Empty);
            _dgv?.Invalidate();
        }

        /// <summary>Closes the open editor without saving and cancels the row's edit in the data source.</summary>
        public void CancelUpdateCurrentRow()
        {
            HideEditor();
            if (GetFocusedRow() is IEditableObject edit) edit.CancelEdit();
            FocusedRowModified = false;
        }

        /// <summary>Ends the row's edit in the data source.</summary>
        public bool UpdateCurrentRow()
        {
            if (!PostEditor()) return false;
            PostHeldRow();
            if (GetFocusedRow() is IEditableObject edit) edit.EndEdit();
            FocusedRowModified = false;
            return true;
        }

        /// <summary>Ends the edit of the data row that SetRowCellValue holds, so a sorted view moves it.</summary>
        private void PostHeldRow()
        {
            var row = _heldRow;
            _heldRow = null;
            if (row != null && row.HasVersion(DataRowVersion.Proposed)) row.EndEdit();
        }
        #endregion

        protected override void Dispose(bool disposing)
        {
            if (disposing) { Detach(); _errorTip.Dispose(); }
            base.Dispose(disposing);
        }
    }
}

namespace DevExpress.XtraGrid.Views.Grid.ViewInfo
{
    public enum GridHitTest { None, EmptyRow, RowCell, Row, Column, ColumnButton, RowIndicator, GroupPanel }

    /// <summary>What is under a point of the grid.</summary>
    public class GridHitInfo
    {
        public GridHitTest HitTest { get; internal set; }
        public int RowHandle { get; internal set; } = GridControl.InvalidRowHandle;
        public GridColumn Column { get; internal set; }
        public bool InRowCell => HitTest == GridHitTest.RowCell;
        internal bool InRow => RowHandle >= 0;
        internal bool InColumn => HitTest == GridHitTest.Column;
    }

    public class GridViewRects
    {
        public int ColumnTotalWidth { get; internal set; }
        public int IndicatorWidth { get; internal set; }
        public Rectangle Bounds { get; internal set; }
    }

    /// <summary>The sizes of a grid view as laid out now.</summary>
    public class GridViewInfo
    {
        private readonly GridView _view;
        internal GridViewInfo(GridView view)
        {
            _view = view;
            var dgv = view.Table;
            ViewRects = new GridViewRects
            {
                ColumnTotalWidth = dgv == null ? 0 : dgv.Columns.Cast<DataGridViewColumn>().Where(c => c.Visible).Sum(c => c.Width),
                IndicatorWidth = dgv != null && dgv.RowHeadersVisible ? dgv.RowHeadersWidth : 0,
                Bounds = dgv?.ClientRectangle ?? Rectangle.Empty,
            };
        }

        public GridViewRects ViewRects { get; }

        /// <summary>The height that shows every row: caption, headers, rows and borders.</summary>
        public int CalcRealViewHeight(Rectangle viewRect)
        {
            var dgv = _view.Table;
            if (dgv == null) return 0;
            int height = (dgv.ColumnHeadersVisible ? dgv.ColumnHeadersHeight : 0) + dgv.Rows.Cast<DataGridViewRow>().Sum(r => r.Height) + 2;
            if (_view.OptionsView.ShowViewCaption) height += _view.GridControl.CaptionLabel.Height;
            if (dgv.ScrollBars.HasFlag(ScrollBars.Horizontal) && ViewRects.ColumnTotalWidth + ViewRects.IndicatorWidth > viewRect.Width) height += SystemInformation.HorizontalScrollBarHeight;
            return Math.Min(height, viewRect.Height);
        }
    }
}
