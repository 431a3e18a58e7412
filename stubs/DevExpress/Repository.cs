// Stand-in for DevExpress.XtraEditors.Repository, .Controls and .Mask (see the README): the
// settings objects behind each editor, their item lists, buttons, masks and event arguments,
// written from the project's callers.
using System;
using System.Collections;
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing;
using System.Linq;
using System.Windows.Forms;
using DevExpress.Utils;
using DevExpress.XtraEditors.Controls;
using DevExpress.XtraEditors.Mask;

namespace DevExpress.XtraEditors.Mask
{
    public enum MaskType { None, DateTime, DateTimeAdvancingCaret, Numeric, RegEx, Regular, Simple, Custom, TimeSpan }
    public enum AutoCompleteType { Default, None, Strong, Optimistic }

    /// <summary>What the user may type: numbers (Numeric) or text matching a regular expression (RegEx).</summary>
    public class MaskProperties
    {
        public MaskType MaskType { get; set; }
        public string EditMask { get; set; } = "";
        public AutoCompleteType AutoComplete { get; set; }
        public bool ShowPlaceHolders { get; set; } = true;
        public bool UseMaskAsDisplayFormat { get; set; }
        public System.Globalization.CultureInfo Culture { get; set; }

        /// <summary>True when the text is acceptable as a whole for this mask.</summary>
        public bool IsMatch(string text)
        {
            if (string.IsNullOrEmpty(text)) return true;
            switch (MaskType)
            {
                case MaskType.Numeric:
                    return decimal.TryParse(text, System.Globalization.NumberStyles.Number, Culture ?? System.Globalization.CultureInfo.CurrentCulture, out _);
                case MaskType.RegEx:
                    // \R. in a mask stands for the culture's decimal separator.
                    string sep = System.Text.RegularExpressions.Regex.Escape((Culture ?? System.Globalization.CultureInfo.CurrentCulture).NumberFormat.NumberDecimalSeparator);
                    return string.IsNullOrEmpty(EditMask) || System.Text.RegularExpressions.Regex.IsMatch(text, "^(?:" + EditMask.Replace(@"\R.", sep) + ")$");
                default:
                    return true;
            }
        }

        /// <summary>True when the character may be typed into a numeric mask.</summary>
        public bool AllowsChar(char c)
        {
            if (MaskType != MaskType.Numeric || char.IsControl(c) || char.IsDigit(c)) return true;
            var nf = (Culture ?? System.Globalization.CultureInfo.CurrentCulture).NumberFormat;
            string s = c.ToString();
            return s == nf.NumberDecimalSeparator || s == nf.NegativeSign || s == nf.NumberGroupSeparator
                || (EditMask ?? "").IndexOfAny(new[] { 'e', 'E' }) >= 0 && (c == 'e' || c == 'E' || c == '+');
        }
    }
}

namespace DevExpress.XtraEditors.Controls
{
    public enum ButtonPredefines { Glyph, Close, Right, Left, Up, Down, Ellipsis, Combo, Minus, Plus, OK, Delete, Undo, Redo, Search, Clear, DropDown, SpinUp, SpinDown, SpinRight, SpinLeft }
    public enum TextEditStyles { Standard, DisableTextEditor, HideTextEditor }
    public enum BorderStyles { Default, NoBorder, Simple, Flat, HotFlat, UltraFlat, Style3D, Office2003 }
    public enum PictureSizeMode { Clip, Stretch, Zoom, StretchHorizontal, StretchVertical, Squeeze }

    public class EditorButton
    {
        public EditorButton() : this(ButtonPredefines.Ellipsis) { }
        public EditorButton(ButtonPredefines kind) { Kind = kind; }
        public ButtonPredefines Kind { get; set; }
        public string Caption { get; set; } = "";
        public bool Visible { get; set; } = true;
        public bool Enabled { get; set; } = true;
        public object Tag { get; set; }
        public bool EnableImageTransparency { get; set; }
    }

    public class EditorButtonCollection : List<EditorButton>
    {
        public new void AddRange(IEnumerable<EditorButton> buttons) => base.AddRange(buttons);
    }

    /// <summary>A list of editor items; a change is reported so shown editors redraw their lists.</summary>
    public class ListItemCollectionBase<T> : IList, IEnumerable<T>
    {
        private readonly List<T> _items = new List<T>();
        private int _updates;
        internal event EventHandler Changed;

        public int Count => _items.Count;
        public T this[int index] { get => _items[index]; set { _items[index] = value; OnChanged(); } }
        object IList.this[int index] { get => _items[index]; set => this[index] = (T)value; }
        public int Add(T item) { _items.Add(item); OnChanged(); return _items.Count - 1; }
        int IList.Add(object value) => Add((T)value);
        public void AddRange(T[] items) { _items.AddRange(items); OnChanged(); }
        public void AddRange(ICollection items) { _items.AddRange(items.Cast<T>()); OnChanged(); }
        public void Insert(int index, T item) { _items.Insert(index, item); OnChanged(); }
        void IList.Insert(int index, object value) => Insert(index, (T)value);
        public void Remove(T item) { if (_items.Remove(item)) OnChanged(); }
        void IList.Remove(object value) => Remove((T)value);
        public void RemoveAt(int index) { _items.RemoveAt(index); OnChanged(); }
        public void Clear() { _items.Clear(); OnChanged(); }
        public bool Contains(T item) => _items.Contains(item);
        bool IList.Contains(object value) => value is T t && _items.Contains(t);
        public int IndexOf(T item) => _items.IndexOf(item);
        int IList.IndexOf(object value) => value is T t ? _items.IndexOf(t) : -1;
        public void BeginUpdate() => _updates++;
        public void EndUpdate() { if (--_updates <= 0) { _updates = 0; OnChanged(); } }
        public bool IsReadOnly => false;
        public bool IsFixedSize => false;
        public object SyncRoot => this;
        public bool IsSynchronized => false;
        public void CopyTo(Array array, int index) => ((ICollection)_items).CopyTo(array, index);
        public IEnumerator<T> GetEnumerator() => _items.GetEnumerator();
        IEnumerator IEnumerable.GetEnumerator() => _items.GetEnumerator();
        internal void Sort(Comparison<T> comparison) => _items.Sort(comparison);
        protected void OnChanged() { if (_updates == 0) Changed?.Invoke(this, EventArgs.Empty); }
    }

    public class ComboBoxItemCollection : ListItemCollectionBase<object> { }

    /// <summary>An entry of an image combo box: the text shown, the value it stands for, an image index.</summary>
    public class ImageComboBoxItem
    {
        public ImageComboBoxItem() : this("", null, -1) { }
        public ImageComboBoxItem(object value) : this(Convert.ToString(value), value, -1) { }
        public ImageComboBoxItem(string description, object value) : this(description, value, -1) { }
        public ImageComboBoxItem(string description, object value, int imageIndex) { Description = description ?? ""; Value = value; ImageIndex = imageIndex; }
        public ImageComboBoxItem(string description, int imageIndex) : this(description, null, imageIndex) { }
        public string Description { get; set; }
        public object Value { get; set; }
        public int ImageIndex { get; set; }
        public override string ToString() => Description;
    }

    public class ImageComboBoxItemCollection : ListItemCollectionBase<ImageComboBoxItem>
    {
        public ImageComboBoxItem GetItem(object value) => this.FirstOrDefault(i => Equals(i.Value, value) || i.Value != null && value != null && i.Value.GetType().IsEnum && Equals(Convert.ToInt64(i.Value), SafeInt(value)));
        private static long? SafeInt(object v) { try { return Convert.ToInt64(v); } catch { return null; } }
    }

    public class RadioGroupItem
    {
        public RadioGroupItem() { }
        public RadioGroupItem(object value, string description) { Value = value; Description = description; }
        public object Value { get; set; }
        private string _description = "";
        /// <summary>The caption; its radio button follows a change.</summary>
        public string Description { get => _description; set { _description = value ?? ""; DescriptionChanged?.Invoke(this, EventArgs.Empty); } }
        internal event EventHandler DescriptionChanged;
        public bool Enabled { get; set; } = true;
        public object Tag { get; set; }
        public override string ToString() => Description;
    }

    public class RadioGroupItemCollection : ListItemCollectionBase<RadioGroupItem> { }

    public class SpinEventArgs : HandledEventArgs
    {
        public SpinEventArgs(bool isSpinUp) { IsSpinUp = isSpinUp; }
        public bool IsSpinUp { get; }
    }

    public delegate void SpinEventHandler(object sender, SpinEventArgs e);

    public class OpenLinkEventArgs : EventArgs
    {
        public OpenLinkEventArgs(object editValue) { EditValue = editValue; }
        public object EditValue { get; set; }
        public bool Handled { get; set; }
    }

    public delegate void OpenLinkEventHandler(object sender, OpenLinkEventArgs e);

    /// <summary>The value an editor is about to save; clear Valid (with ErrorText) to keep the user editing.</summary>
    public class BaseContainerValidateEditorEventArgs : EventArgs
    {
        public BaseContainerValidateEditorEventArgs(object value) { Value = value; }
        public object Value { get; set; }
        public bool Valid { get; set; } = true;
        public string ErrorText { get; set; } = "";
    }

    public delegate void BaseContainerValidateEditorEventHandler(object sender, BaseContainerValidateEditorEventArgs e);

}

namespace DevExpress.XtraEditors.Repository
{
    /// <summary>
    /// The settings and events of an editor kind. An editor made from it (in a grid cell or on a
    /// bar) shares it, and raises its EditValueChanged with the editor as sender.
    /// </summary>
    public class RepositoryItem : Component, ISupportInitialize
    {
        private int _updates;
        /// <summary>Milliseconds that a typed change waits before EditValueChanged fires (Buffered mode).</summary>
        public static int EditValueChangedFiringDelay { get; set; }

        public event EventHandler EditValueChanged;
        public event EventHandler PropertiesChanged;

        public string Name { get; set; } = "";
        public object Tag { get; set; }
        public bool AutoHeight { get; set; } = true;
        public bool ReadOnly { get; set; }
        public bool AllowFocused { get; set; } = true;
        public string AccessibleName { get; set; }
        public AccessibleRole AccessibleRole { get; set; } = AccessibleRole.Default;
        public AppearanceObject Appearance { get; } = new AppearanceObject();
        public FormatInfo DisplayFormat { get; } = new FormatInfo();
        public FormatInfo EditFormat { get; } = new FormatInfo();
        public BorderStyles BorderStyle { get; set; }

        public void BeginUpdate() => _updates++;
        public void EndUpdate() { if (--_updates <= 0) { _updates = 0; OnPropertiesChanged(); } }
        public void BeginInit() { }
        public void EndInit() { }

        protected internal void OnPropertiesChanged() { if (_updates == 0) PropertiesChanged?.Invoke(this, EventArgs.Empty); }
        internal void RaiseEditValueChanged(object editor) => EditValueChanged?.Invoke(editor, EventArgs.Empty);

        /// <summary>Text shown for a value when no editor is open.</summary>
        public virtual string GetDisplayText(object value) => DisplayFormat.GetDisplayText(value);

        /// <summary>Makes an editor that uses these settings.</summary>
        public virtual BaseEdit CreateEditor() => new TextEdit(this);
    }

    public class RepositoryItemTextEdit : RepositoryItem
    {
        public MaskProperties Mask { get; } = new MaskProperties();
        public DefaultBoolean AllowNullInput { get; set; } = DefaultBoolean.Default;
        public int MaxLength { get; set; }
        /// <summary>Raised by the Up and Down keys and the mouse wheel; Handled keeps the editor from changing the value.</summary>
        public event SpinEventHandler Spin;
        internal bool RaiseSpin(object editor, bool up) { var e = new SpinEventArgs(up); Spin?.Invoke(editor, e); return !e.Handled; }
        public override BaseEdit CreateEditor() => new TextEdit(this);
    }

    public class RepositoryItemButtonEdit : RepositoryItemTextEdit
    {
        public EditorButtonCollection Buttons { get; } = new EditorButtonCollection();
        public TextEditStyles TextEditStyle { get; set; }
        public override BaseEdit CreateEditor() => new ButtonEdit(this);
    }

    public class RepositoryItemPopupBase : RepositoryItemButtonEdit
    {
        public event EventHandler Popup;
        public event EventHandler CloseUp;
        public int DropDownRows { get; set; } = 7;
        internal void RaisePopup(object editor) => Popup?.Invoke(editor, EventArgs.Empty);
        internal void RaiseCloseUp(object editor) => CloseUp?.Invoke(editor, EventArgs.Empty);
    }

    public class RepositoryItemComboBox : RepositoryItemPopupBase
    {
        public event EventHandler SelectedIndexChanged;
        public ComboBoxItemCollection Items { get; } = new ComboBoxItemCollection();
        public bool Sorted { get; set; }
        internal void RaiseSelectedIndexChanged(object editor) => SelectedIndexChanged?.Invoke(editor, EventArgs.Empty);
        public override string GetDisplayText(object value) => Convert.ToString(value) ?? "";
        public override BaseEdit CreateEditor() => new ComboBoxEdit(this);
    }

    public class RepositoryItemImageComboBox : RepositoryItemPopupBase
    {
        public event EventHandler SelectedIndexChanged;
        public ImageComboBoxItemCollection Items { get; } = new ImageComboBoxItemCollection();
        public ImageList SmallImages { get; set; }
        public HorzAlignment GlyphAlignment { get; set; }
        internal void RaiseSelectedIndexChanged(object editor) => SelectedIndexChanged?.Invoke(editor, EventArgs.Empty);
        public override string GetDisplayText(object value) => Items.GetItem(value)?.Description ?? Convert.ToString(value) ?? "";
        public override BaseEdit CreateEditor() => new ImageComboBoxEdit(this);
    }

    public class RepositoryItemSpinEdit : RepositoryItemButtonEdit
    {
        public decimal MinValue { get; set; }
        public decimal MaxValue { get; set; }
        public decimal Increment { get; set; } = 1;
        public bool IsFloatValue { get; set; } = true;
        public override BaseEdit CreateEditor() => new SpinEdit(this);
    }

    public class RepositoryItemCheckEdit : RepositoryItem
    {
        public event EventHandler CheckedChanged;
        public string Caption { get; set; } = "";
        public HorzAlignment GlyphAlignment { get; set; }
        public bool UseParentBackground { get; set; }
        public bool AutoWidth { get; set; }
        internal void RaiseCheckedChanged(object editor) => CheckedChanged?.Invoke(editor, EventArgs.Empty);
        public override string GetDisplayText(object value) => Caption;
        public override BaseEdit CreateEditor() => new CheckEdit(this);
    }

    public class RepositoryItemHyperLinkEdit : RepositoryItemButtonEdit
    {
        public event OpenLinkEventHandler OpenLink;
        public string Caption { get; set; } = "";
        public bool SingleClick { get; set; }
        public Color LinkColor { get; set; } = Color.Blue;
        internal bool RaiseOpenLink(object editor, OpenLinkEventArgs e) { OpenLink?.Invoke(editor, e); return e.Handled; }
        public override string GetDisplayText(object value) => string.IsNullOrEmpty(Caption) ? base.GetDisplayText(value) : Caption;
        public override BaseEdit CreateEditor() => new HyperLinkEdit(this);
    }

    public class RepositoryItemPictureEdit : RepositoryItem
    {
        public bool ShowMenu { get; set; } = true;
        public PictureSizeMode SizeMode { get; set; }
        public override BaseEdit CreateEditor() => new PictureEdit(this);
    }

    public class RepositoryItemRadioGroup : RepositoryItem
    {
        public event EventHandler SelectedIndexChanged;
        public RadioGroupItemCollection Items { get; } = new RadioGroupItemCollection();
        public int Columns { get; set; }
        internal void RaiseSelectedIndexChanged(object editor) => SelectedIndexChanged?.Invoke(editor, EventArgs.Empty);
        public override string GetDisplayText(object value) => Items.FirstOrDefault(i => Equals(i.Value, value))?.Description ?? "";
        public override BaseEdit CreateEditor() => new RadioGroup(this);
    }

    public class RepositoryItemColorEdit : RepositoryItemPopupBase
    {
        public bool ShowCustomColors { get; set; } = true;
        public bool ShowSystemColors { get; set; } = true;
        public override string GetDisplayText(object value) => value is Color c ? (c.IsNamedColor ? c.Name : $"{c.R}, {c.G}, {c.B}") : base.GetDisplayText(value);
        public override BaseEdit CreateEditor() => new ColorEdit(this);
    }

    /// <summary>The editors that a grid or bar manager holds, found by index or by name.</summary>
    public class RepositoryItemCollection : IEnumerable<RepositoryItem>
    {
        private readonly List<RepositoryItem> _items = new List<RepositoryItem>();
        public int Count => _items.Count;
        public RepositoryItem this[int index] => _items[index];
        public RepositoryItem this[string name] => _items.FirstOrDefault(i => i.Name == name);
        public int Add(RepositoryItem item) { if (!_items.Contains(item)) _items.Add(item); return _items.IndexOf(item); }
        public void AddRange(RepositoryItem[] items) { foreach (var i in items) Add(i); }
        public void Remove(RepositoryItem item) => _items.Remove(item);
        public void RemoveAt(int index) => _items.RemoveAt(index);
        public bool Contains(RepositoryItem item) => _items.Contains(item);
        public void Clear() => _items.Clear();
        public IEnumerator<RepositoryItem> GetEnumerator() => _items.GetEnumerator();
        IEnumerator IEnumerable.GetEnumerator() => _items.GetEnumerator();
    }
}
