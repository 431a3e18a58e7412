// Stand-in for DevExpress.XtraEditors (see the README): editors and containers written from the
// project's callers on Windows Forms controls. Editors show and edit EditValue and raise
// EditValueChanged (and their repository item's EditValueChanged, with the editor as sender).
using System;
using System.ComponentModel;
using System.Drawing;
using System.Globalization;
using System.Linq;
using System.Windows.Forms;
using DevExpress.LookAndFeel;
using DevExpress.Utils;
using DevExpress.XtraEditors.Controls;
using DevExpress.XtraEditors.Mask;
using DevExpress.XtraEditors.Repository;

namespace DevExpress.XtraEditors
{
    public enum ImageLocation { Default, TopCenter, TopLeft, TopRight, MiddleCenter, MiddleLeft, MiddleRight, BottomCenter, BottomLeft, BottomRight }
    public enum HotTrackSelectMode { SelectItemOnHotTrack, SelectItemOnClick, SelectItemOnHotTrackEx }
    public enum HighlightStyle { Default, Standard, Skinned }
    public enum DropDownArrowStyle { Default, Show, SplitButton, Hide }

    /// <summary>Helpers shared by the controls: they copy an appearance onto a control as it changes.</summary>
    internal static class AppearanceBinder
    {
        public static void Bind(AppearanceObject appearance, Control control) => appearance.Changed += (s, e) => appearance.ApplyTo(control);
    }

    /// <summary>
    /// An editor of one value. The settings live in Properties (a repository item); when the
    /// value changes, EditValueChanged is raised here and on Properties.
    /// </summary>
    [DefaultEvent("EditValueChanged")]
    public class BaseEdit : Control
    {
        private object _editValue;
        private bool _inValueChange;
        internal bool IsInplace;

        public BaseEdit() : this(null) { }
        internal BaseEdit(RepositoryItem properties)
        {
            IsInplace = properties != null;
            PropertiesCore = properties ?? CreateRepositoryItem();
            AppearanceBinder.Bind(PropertiesCore.Appearance, this);
            PropertiesCore.Appearance.ApplyTo(this);
            SetStyle(ControlStyles.SupportsTransparentBackColor, true);
        }

        public event EventHandler EditValueChanged;

        protected RepositoryItem PropertiesCore { get; }
        public RepositoryItem Properties => PropertiesCore;
        protected virtual RepositoryItem CreateRepositoryItem() => new RepositoryItem();

        public UserLookAndFeel LookAndFeel { get; } = new UserLookAndFeel();
        public bool EnterMoveNextControl { get; set; }
        public bool IsModified { get; set; }
        public BorderStyles BorderStyle { get; set; }
        public string ErrorText { get; set; } = "";
        public bool ReadOnly { get => Properties.ReadOnly; set { Properties.ReadOnly = value; OnPropertiesChanged(); } }
        public bool AutoSizeInLayoutControl { get; set; }

        [Bindable(true)]
        public virtual object EditValue
        {
            get => _editValue;
            set => SetEditValue(value, false);
        }

        /// <summary>Sets the starting value of a new editor, with no events.</summary>
        protected internal void SetInitialValue(object value) { _editValue = value; ShowValue(); }

        /// <summary>Sets the value; fromUser says the change came from the inner control.</summary>
        protected internal void SetEditValue(object value, bool fromUser)
        {
            if (Equals(_editValue, value) || _inValueChange) return;
            _editValue = value;
            _inValueChange = true;
            try
            {
                if (!fromUser) ShowValue();
                IsModified = true;
                OnEditValueChanged();
            }
            finally { _inValueChange = false; }
        }

        protected virtual void OnEditValueChanged()
        {
            EditValueChanged?.Invoke(this, EventArgs.Empty);
            Properties.RaiseEditValueChanged(this);
        }

        /// <summary>Shows the current EditValue in the inner control.</summary>
        protected virtual void ShowValue() { Invalidate(); }
        protected virtual void OnPropertiesChanged() { ShowValue(); }

        public virtual void SelectAll() { }
        public virtual void ShowPopup() { }

        protected override void OnKeyDown(KeyEventArgs e)
        {
            base.OnKeyDown(e);
            if (EnterMoveNextControl && e.KeyCode == Keys.Enter) { FindForm()?.SelectNextControl(this, true, true, true, true); e.Handled = true; }
        }

        /// <summary>Routes the inner control's keys and mouse to the editor's own events.</summary>
        protected void HookInner(Control inner)
        {
            inner.KeyDown += (s, e) => OnKeyDown(e);
            inner.KeyUp += (s, e) => OnKeyUp(e);
            inner.KeyPress += (s, e) => OnKeyPress(e);
            inner.MouseUp += (s, e) => OnMouseUp(e);
            inner.MouseDown += (s, e) => OnMouseDown(e);
            inner.MouseClick += (s, e) => OnMouseClick(e);
            inner.MouseDoubleClick += (s, e) => OnMouseDoubleClick(e);
            inner.Click += (s, e) => OnClick(e);
            inner.GotFocus += (s, e) => OnGotFocus(e);
            inner.Enter += (s, e) => OnEnter(e);
            inner.Leave += (s, e) => OnLeave(e);
            inner.LostFocus += (s, e) => OnLostFocus(e);
            inner.Validating += (s, e) => OnValidating(e);
            inner.DragDrop += (s, e) => OnDragDrop(e);
            inner.DragOver += (s, e) => OnDragOver(e);
        }

        protected override void OnEnter(EventArgs e)
        {
            base.OnEnter(e);
            var inner = Controls.Cast<Control>().FirstOrDefault(c => c.CanSelect);
            if (inner != null && !inner.Focused) inner.Focus();
        }
    }

    /// <summary>A one-line text editor. A numeric or regular-expression mask limits what is kept.</summary>
    public class TextEdit : BaseEdit
    {
        protected readonly Control Inner;
        private bool _showing;

        public TextEdit() : this(null) { }
        internal TextEdit(RepositoryItem properties) : base(properties)
        {
            Inner = CreateInner();
            Inner.Dock = DockStyle.Fill;
            Controls.Add(Inner);
            HookInner(Inner);
            Inner.TextChanged += (s, e) => { if (!_showing) OnInnerTextChanged(); };
            Inner.KeyPress += (s, e) => { if (Inner is TextBox && !Properties.Mask.AllowsChar(e.KeyChar)) e.Handled = true; };
            Inner.Leave += (s, e) => ShowValue();
            Inner.KeyDown += (s, e) => { if ((e.KeyCode == Keys.Up || e.KeyCode == Keys.Down) && Inner is TextBox) Properties.RaiseSpin(this, e.KeyCode == Keys.Up); };
            Inner.MouseWheel += (s, e) => { if (Inner.Focused && Inner is TextBox) Properties.RaiseSpin(this, e.Delta > 0); };
            Size = new Size(100, Inner.PreferredSize.Height);
            PropertiesCore.PropertiesChanged += (s, e) => OnPropertiesChanged();
            ApplyProperties();
        }

        protected override RepositoryItem CreateRepositoryItem() => new RepositoryItemTextEdit();
        public new RepositoryItemTextEdit Properties => (RepositoryItemTextEdit)PropertiesCore;
        protected virtual Control CreateInner() => new TextBox { BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle };
        protected TextBox TextBox => Inner as TextBox;

        public override string Text
        {
            get => Inner?.Text ?? base.Text;
            set { if (Inner == null) base.Text = value; else { Inner.Text = value; OnInnerTextChanged(); } }
        }

        public override void SelectAll() => TextBox?.SelectAll();

        protected override void OnPropertiesChanged() { ApplyProperties(); base.OnPropertiesChanged(); }

        private void ApplyProperties()
        {
            if (TextBox == null) return;
            TextBox.ReadOnly = Properties.ReadOnly;
            if (Properties.MaxLength > 0) TextBox.MaxLength = Properties.MaxLength;
            var h = Properties.Appearance.TextOptions.HAlignment;
            TextBox.TextAlign = h == HorzAlignment.Far ? HorizontalAlignment.Right : h == HorzAlignment.Center ? HorizontalAlignment.Center : HorizontalAlignment.Left;
        }

        /// <summary>Turns typed text into the value: a number for a numeric mask, else the text.</summary>
        protected virtual void OnInnerTextChanged()
        {
            OnTextChanged(EventArgs.Empty);
            string text = Inner.Text;
            var mask = Properties.Mask;
            if (text.Length == 0)
            {
                SetEditValue(Properties.AllowNullInput == DefaultBoolean.False && mask.MaskType == MaskType.Numeric ? (object)0m : (EditValue is string ? "" : null), true);
                return;
            }
            if (!mask.IsMatch(text)) return;
            if (mask.MaskType == MaskType.Numeric && decimal.TryParse(text, NumberStyles.Number | NumberStyles.AllowExponent, mask.Culture ?? CultureInfo.CurrentCulture, out var d))
                SetEditValue(ConvertLike(EditValue, d), true);
            else
                SetEditValue(text, true);
        }

        /// <summary>Keeps the numeric type that the value had (double, int...).</summary>
        private static object ConvertLike(object old, decimal d)
        {
            try { return old == null || old is string || old is decimal ? d : Convert.ChangeType(d, old.GetType(), CultureInfo.InvariantCulture); }
            catch { return d; }
        }

        protected override void ShowValue()
        {
            if (Inner == null) return;
            _showing = true;
            try
            {
                var v = EditValue;
                string text;
                if (Inner.Focused) text = Properties.EditFormat.FormatType != FormatType.None ? Properties.EditFormat.GetDisplayText(v) : Convert.ToString(v, CultureInfo.CurrentCulture);
                else if (Properties.Mask.MaskType == MaskType.Numeric && Properties.Mask.UseMaskAsDisplayFormat && v is IFormattable f && !string.IsNullOrEmpty(Properties.Mask.EditMask))
                    text = f.ToString(Properties.Mask.EditMask, Properties.Mask.Culture ?? CultureInfo.CurrentCulture);
                else text = Properties.GetDisplayText(v);
                if (Inner.Text != text) Inner.Text = text ?? "";
            }
            finally { _showing = false; }
        }
    }

    /// <summary>A text editor of several lines, with a vertical scroll bar.</summary>
    public class MemoEdit : TextEdit
    {
        protected override Control CreateInner() => new TextBox { BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle, Multiline = true, ScrollBars = ScrollBars.Vertical };
    }

    /// <summary>A text editor with buttons; the combo and spin editors build on it.</summary>
    public class ButtonEdit : TextEdit
    {
        public ButtonEdit() : this(null) { }
        internal ButtonEdit(RepositoryItem properties) : base(properties) { }
        protected override RepositoryItem CreateRepositoryItem() => new RepositoryItemButtonEdit();
        public new RepositoryItemButtonEdit Properties => (RepositoryItemButtonEdit)PropertiesCore;
    }

    public class PopupBaseEdit : ButtonEdit
    {
        public PopupBaseEdit() : this(null) { }
        internal PopupBaseEdit(RepositoryItem properties) : base(properties) { }
        protected override RepositoryItem CreateRepositoryItem() => new RepositoryItemPopupBase();
        public new RepositoryItemPopupBase Properties => (RepositoryItemPopupBase)PropertiesCore;
        public override void ShowPopup() { if (Inner is ComboBox c) c.DroppedDown = true; }
    }

    /// <summary>A drop-down list over Properties.Items; the value is the selected item.</summary>
    public class ComboBoxEdit : PopupBaseEdit
    {
        private bool _filling;
        private int _lastIndex = -1;

        public ComboBoxEdit() : this(null) { }
        internal ComboBoxEdit(RepositoryItem properties) : base(properties)
        {
            var combo = Combo;
            combo.SelectedIndexChanged += (s, e) => { if (!_filling) OnComboSelected(); };
            combo.DropDown += (s, e) => PopupProperties.RaisePopup(this);
            combo.DropDownClosed += (s, e) => PopupProperties.RaiseCloseUp(this);
            HookItems();
            FillItems();
        }

        private RepositoryItemPopupBase PopupProperties => (RepositoryItemPopupBase)PropertiesCore;
        protected ComboBox Combo => (ComboBox)Inner;
        protected override Control CreateInner() => new ComboBox { DropDownStyle = ComboBoxStyle.DropDownList, FlatStyle = FlatStyle.System };
        protected override RepositoryItem CreateRepositoryItem() => new RepositoryItemComboBox();
        public new RepositoryItemComboBox Properties => (RepositoryItemComboBox)PropertiesCore;

        protected virtual void HookItems() => Properties.Items.Changed += (s, e) => FillItems();
        protected virtual object[] ListItems => Properties.Items.Cast<object>().ToArray();
        protected virtual object ItemToValue(object item) => item;
        protected virtual int ValueToIndex(object value)
        {
            var items = ListItems;
            for (int i = 0; i < items.Length; i++) if (Equals(items[i], value)) return i;
            return -1;
        }
        protected virtual void RaiseSelectedIndexChanged() => Properties.RaiseSelectedIndexChanged(this);

        public event EventHandler SelectedIndexChanged;

        /// <summary>Refills the list from the items, keeping the value's entry selected.</summary>
        protected void FillItems()
        {
            if (Combo == null) return;
            _filling = true;
            try
            {
                var combo = Combo;
                combo.BeginUpdate();
                combo.Items.Clear();
                var items = ListItems;
                if (PopupProperties is RepositoryItemComboBox rc && rc.Sorted) items = items.OrderBy(i => Convert.ToString(i), StringComparer.CurrentCulture).ToArray();
                combo.Items.AddRange(items.Select(i => i ?? "").ToArray());
                combo.MaxDropDownItems = Math.Max(1, Math.Min(100, PopupProperties.DropDownRows));
                combo.EndUpdate();
                var style = PopupProperties.TextEditStyle;
                combo.DropDownStyle = style == TextEditStyles.Standard && !(this is ImageComboBoxEdit) ? ComboBoxStyle.DropDown : ComboBoxStyle.DropDownList;
                combo.SelectedIndex = ValueToIndex(EditValue);
                _lastIndex = combo.SelectedIndex;
            }
            finally { _filling = false; }
        }

        protected override void OnPropertiesChanged() { FillItems(); base.OnPropertiesChanged(); }

        private void OnComboSelected()
        {
            int index = Combo.SelectedIndex;
            if (index >= 0) SetEditValue(ItemToValue(Combo.Items[index]), true);
            if (index != _lastIndex)
            {
                _lastIndex = index;
                SelectedIndexChanged?.Invoke(this, EventArgs.Empty);
                RaiseSelectedIndexChanged();
            }
        }

        protected override void OnInnerTextChanged()
        {
            OnTextChanged(EventArgs.Empty);
            if (Combo.DropDownStyle == ComboBoxStyle.DropDown && Combo.SelectedIndex < 0) SetEditValue(Combo.Text, true);
        }

        protected override void ShowValue()
        {
            if (Inner == null) return;
            _filling = true;
            try
            {
                int index = ValueToIndex(EditValue);
                Combo.SelectedIndex = index;
                if (index < 0 && Combo.DropDownStyle == ComboBoxStyle.DropDown) Combo.Text = Convert.ToString(EditValue) ?? "";
            }
            finally { _filling = false; }
            if (Combo.SelectedIndex != _lastIndex)
            {
                _lastIndex = Combo.SelectedIndex;
                SelectedIndexChanged?.Invoke(this, EventArgs.Empty);
                RaiseSelectedIndexChanged();
            }
        }

        public int SelectedIndex
        {
            get => Combo.SelectedIndex;
            set
            {
                var items = Combo.Items;
                if (value < 0 || value >= items.Count) { EditValue = null; ShowValue(); }
                else EditValue = ItemToValue(items[value]);
            }
        }

        public object SelectedItem
        {
            get => Combo.SelectedIndex >= 0 ? Combo.Items[Combo.SelectedIndex] : null;
            set { int i = value == null ? -1 : Combo.Items.IndexOf(value); SelectedIndex = i; }
        }

        public override string Text { get => Combo?.Text ?? base.Text; set { if (Combo == null) base.Text = value; else { int i = Combo.FindStringExact(value ?? ""); if (i >= 0) SelectedIndex = i; else if (Combo.DropDownStyle == ComboBoxStyle.DropDown) Combo.Text = value; else SelectedIndex = -1; } } }
    }

    /// <summary>A drop-down list of ImageComboBoxItem; the value is the item's Value.</summary>
    public class ImageComboBoxEdit : ComboBoxEdit
    {
        public ImageComboBoxEdit() : this(null) { }
        internal ImageComboBoxEdit(RepositoryItem properties) : base(properties) { }
        protected override RepositoryItem CreateRepositoryItem() => new RepositoryItemImageComboBox();
        public new RepositoryItemImageComboBox Properties => (RepositoryItemImageComboBox)PropertiesCore;
        protected override void HookItems() => Properties.Items.Changed += (s, e) => FillItems();
        protected override object[] ListItems => Properties.Items.Cast<object>().ToArray();
        protected override object ItemToValue(object item) => ((ImageComboBoxItem)item).Value;
        protected override int ValueToIndex(object value)
        {
            var item = Properties.Items.GetItem(value);
            return item == null ? -1 : Properties.Items.IndexOf(item);
        }
        protected override void RaiseSelectedIndexChanged() => Properties.RaiseSelectedIndexChanged(this);
        public new ImageComboBoxItem SelectedItem { get => (ImageComboBoxItem)base.SelectedItem; set => base.SelectedItem = value; }
    }

    /// <summary>A number with up and down buttons; the value is a decimal.</summary>
    public class SpinEdit : BaseEdit
    {
        private readonly NumericUpDown _spin = new NumericUpDown { Dock = DockStyle.Fill, Minimum = decimal.MinValue, Maximum = decimal.MaxValue };
        private bool _showing;

        public SpinEdit() : this(null) { }
        internal SpinEdit(RepositoryItem properties) : base(properties)
        {
            Controls.Add(_spin);
            HookInner(_spin);
            Size = new Size(100, _spin.PreferredHeight);
            _spin.ValueChanged += (s, e) => { if (!_showing) SetEditValue(_spin.Value, true); };
            PropertiesCore.PropertiesChanged += (s, e) => OnPropertiesChanged();
            SetInitialValue(0m);
            ApplyProperties();
        }

        public event EventHandler ValueChanged;
        public event SpinEventHandler Spin;

        protected override RepositoryItem CreateRepositoryItem() => new RepositoryItemSpinEdit();
        public new RepositoryItemSpinEdit Properties => (RepositoryItemSpinEdit)PropertiesCore;

        public decimal Value { get => Convert.ToDecimal(EditValue ?? 0m, CultureInfo.CurrentCulture); set => EditValue = value; }
        public override string Text { get => _spin.Text; set => EditValue = decimal.Parse(value, CultureInfo.CurrentCulture); }

        private void ApplyProperties()
        {
            var p = Properties;
            bool limited = p.MinValue != 0 || p.MaxValue != 0;
            _spin.Minimum = limited ? p.MinValue : decimal.MinValue;
            _spin.Maximum = limited ? p.MaxValue : decimal.MaxValue;
            _spin.Increment = p.Increment;
            _spin.DecimalPlaces = p.IsFloatValue ? Math.Max(_spin.DecimalPlaces, DecimalsOf(p.DisplayFormat.FormatString)) : 0;
            _spin.ReadOnly = p.ReadOnly;
            _spin.TextAlign = p.Appearance.TextOptions.HAlignment == HorzAlignment.Near ? HorizontalAlignment.Left : HorizontalAlignment.Right;
        }

        private static int DecimalsOf(string format)
        {
            if (string.IsNullOrEmpty(format)) return 2;
            var digits = new string(format.Where(char.IsDigit).ToArray());
            return int.TryParse(digits, out int n) ? Math.Min(n, 10) : format.Contains(".") ? format.Length - format.IndexOf('.') - 1 : 2;
        }

        protected override void OnPropertiesChanged() { ApplyProperties(); base.OnPropertiesChanged(); }

        protected override void OnEditValueChanged()
        {
            base.OnEditValueChanged();
            ValueChanged?.Invoke(this, EventArgs.Empty);
        }

        protected override void ShowValue()
        {
            _showing = true;
            try
            {
                decimal v = 0;
                try { v = Convert.ToDecimal(EditValue ?? 0m, CultureInfo.CurrentCulture); } catch { }
                _spin.Value = Math.Max(_spin.Minimum, Math.Min(_spin.Maximum, v));
            }
            finally { _showing = false; }
        }

        protected override void OnMouseWheel(MouseEventArgs e)
        {
            if (Properties.RaiseSpin(this, e.Delta > 0) && RaiseOwnSpin(e.Delta > 0)) base.OnMouseWheel(e);
        }

        private bool RaiseOwnSpin(bool up) { var e = new SpinEventArgs(up); Spin?.Invoke(this, e); return !e.Handled; }
        public override void SelectAll() => _spin.Select(0, _spin.Text.Length);
    }

    /// <summary>A check box; the value is a bool (or Properties.ValueChecked/ValueUnchecked).</summary>
    public class CheckEdit : BaseEdit
    {
        private readonly CheckBox _box = new CheckBox { Dock = DockStyle.Fill, AutoSize = false, UseVisualStyleBackColor = true };
        private bool _showing;

        public CheckEdit() : this(null) { }
        internal CheckEdit(RepositoryItem properties) : base(properties)
        {
            Controls.Add(_box);
            HookInner(_box);
            Size = new Size(75, 19);
            _box.CheckedChanged += (s, e) => { if (!_showing) SetEditValue(_box.Checked, true); };
            PropertiesCore.PropertiesChanged += (s, e) => OnPropertiesChanged();
            SetInitialValue(false);
            ApplyProperties();
        }

        public event EventHandler CheckedChanged;

        protected override RepositoryItem CreateRepositoryItem() => new RepositoryItemCheckEdit();
        public new RepositoryItemCheckEdit Properties => (RepositoryItemCheckEdit)PropertiesCore;

        public bool Checked { get => EditValue is bool b && b; set => EditValue = value; }
        public override string Text { get => Properties.Caption; set { Properties.Caption = value ?? ""; ApplyProperties(); } }

        private void ApplyProperties()
        {
            _box.Text = Properties.Caption;
            _box.Enabled = !Properties.ReadOnly;
            _box.CheckAlign = Properties.GlyphAlignment == HorzAlignment.Far ? ContentAlignment.MiddleRight : ContentAlignment.MiddleLeft;
            if (Properties.AutoWidth) Width = _box.PreferredSize.Width + 4;
            if (Properties.UseParentBackground) BackColor = Color.Transparent;
        }

        protected override void OnPropertiesChanged() { ApplyProperties(); base.OnPropertiesChanged(); }

        protected override void OnEditValueChanged()
        {
            base.OnEditValueChanged();
            CheckedChanged?.Invoke(this, EventArgs.Empty);
            Properties.RaiseCheckedChanged(this);
        }

        protected override void ShowValue()
        {
            _showing = true;
            try { _box.Checked = Checked; }
            finally { _showing = false; }
        }

    }

    /// <summary>A colour picker; the value is a Color.</summary>
    public class ColorEdit : BaseEdit
    {
        private readonly Button _button = new Button { Dock = DockStyle.Fill, FlatStyle = FlatStyle.Flat, TextAlign = ContentAlignment.MiddleRight };

        public ColorEdit() : this(null) { }
        internal ColorEdit(RepositoryItem properties) : base(properties)
        {
            Controls.Add(_button);
            HookInner(_button);
            Size = new Size(100, 21);
            SetInitialValue(Color.Empty);
            _button.Click += (s, e) =>
            {
                if (Properties.ReadOnly) return;
                using (var dlg = new ColorDialog { Color = Color, FullOpen = Properties.ShowCustomColors })
                    if (dlg.ShowDialog(FindForm()) == DialogResult.OK) SetEditValue(dlg.Color, true);
                ShowValue();
            };
            _button.Paint += (s, e) =>
            {
                var r = new Rectangle(4, 4, 24, _button.Height - 9);
                using (var b = new SolidBrush(Color)) e.Graphics.FillRectangle(b, r);
                e.Graphics.DrawRectangle(Pens.Black, r);
            };
        }

        protected override RepositoryItem CreateRepositoryItem() => new RepositoryItemColorEdit();
        public new RepositoryItemColorEdit Properties => (RepositoryItemColorEdit)PropertiesCore;
        public Color Color
        {
            get => EditValue is Color c ? c : Color.Empty;
            set => EditValue = value;
        }
        protected override void ShowValue() { _button.Text = Properties.GetDisplayText(Color); _button.Invalidate(); }
    }

    /// <summary>A link; clicking it raises OpenLink (on the editor and on Properties).</summary>
    public class HyperLinkEdit : BaseEdit
    {
        private readonly LinkLabel _link = new LinkLabel { Dock = DockStyle.Fill, AutoSize = false, TextAlign = ContentAlignment.MiddleLeft };

        public HyperLinkEdit() : this(null) { }
        internal HyperLinkEdit(RepositoryItem properties) : base(properties)
        {
            Controls.Add(_link);
            HookInner(_link);
            Size = new Size(100, 19);
            _link.LinkClicked += (s, e) => PerformOpenLink();
            PropertiesCore.PropertiesChanged += (s, e) => ShowValue();
            ShowValue();
        }

        public event OpenLinkEventHandler OpenLink;
        protected override RepositoryItem CreateRepositoryItem() => new RepositoryItemHyperLinkEdit();
        public new RepositoryItemHyperLinkEdit Properties => (RepositoryItemHyperLinkEdit)PropertiesCore;

        /// <summary>Raises OpenLink on the editor, then on Properties unless handled.</summary>
        internal void PerformOpenLink()
        {
            var e = new OpenLinkEventArgs(EditValue);
            OpenLink?.Invoke(this, e);
            if (!e.Handled) Properties.RaiseOpenLink(this, e);
        }

        protected override void ShowValue()
        {
            _link.Text = Properties.GetDisplayText(EditValue);
            _link.LinkColor = Properties.Appearance.ForeColor.IsEmpty ? Properties.LinkColor : Properties.Appearance.ForeColor;
        }
    }

    /// <summary>Shows an image; the value is the Image.</summary>
    public class PictureEdit : BaseEdit
    {
        private readonly PictureBox _picture = new PictureBox { Dock = DockStyle.Fill, SizeMode = PictureBoxSizeMode.Zoom };
        public PictureEdit() : this(null) { }
        internal PictureEdit(RepositoryItem properties) : base(properties) { Controls.Add(_picture); HookInner(_picture); }
        protected override RepositoryItem CreateRepositoryItem() => new RepositoryItemPictureEdit();
        public new RepositoryItemPictureEdit Properties => (RepositoryItemPictureEdit)PropertiesCore;
        public Image Image { get => EditValue as Image; set => EditValue = value; }
        protected override void ShowValue()
        {
            _picture.Image = Image;
            _picture.SizeMode = Properties.SizeMode == PictureSizeMode.Clip ? PictureBoxSizeMode.Normal : Properties.SizeMode == PictureSizeMode.Stretch ? PictureBoxSizeMode.StretchImage : PictureBoxSizeMode.Zoom;
        }
    }

    /// <summary>A set of radio buttons over Properties.Items; the value is the picked item's Value.</summary>
    public class RadioGroup : BaseEdit
    {
        private readonly TableLayoutPanel _panel = new TableLayoutPanel { Dock = DockStyle.Fill };
        private bool _showing;
        private int _lastIndex = -1;

        public RadioGroup() : this(null) { }
        internal RadioGroup(RepositoryItem properties) : base(properties)
        {
            Controls.Add(_panel);
            Size = new Size(100, 96);
            Properties.Items.Changed += (s, e) => Fill();
            PropertiesCore.PropertiesChanged += (s, e) => Fill();
            Fill();
        }

        public event EventHandler SelectedIndexChanged;
        protected override RepositoryItem CreateRepositoryItem() => new RepositoryItemRadioGroup();
        public new RepositoryItemRadioGroup Properties => (RepositoryItemRadioGroup)PropertiesCore;

        public int SelectedIndex
        {
            get { for (int i = 0; i < Properties.Items.Count; i++) if (Equals(Properties.Items[i].Value, EditValue)) return i; return -1; }
            set => EditValue = value >= 0 && value < Properties.Items.Count ? Properties.Items[value].Value : null;
        }

        private void Fill()
        {
            _panel.SuspendLayout();
            foreach (Control c in _panel.Controls.Cast<Control>().ToArray()) c.Dispose();
            _panel.Controls.Clear();
            int n = Properties.Items.Count;
            int columns = Properties.Columns > 0 ? Properties.Columns : 1;
            _panel.ColumnCount = columns;
            _panel.RowCount = Math.Max(1, (n + columns - 1) / columns);
            _panel.ColumnStyles.Clear();
            for (int c = 0; c < columns; c++) _panel.ColumnStyles.Add(new ColumnStyle(SizeType.Percent, 100f / columns));
            for (int i = 0; i < n; i++)
            {
                int index = i;
                var item = Properties.Items[i];
                var rb = new RadioButton { Text = item.Description, Enabled = item.Enabled && !Properties.ReadOnly, AutoSize = true, Tag = item };
                rb.CheckedChanged += (s, e) => { if (!_showing && rb.Checked) SetEditValue(item.Value, true); };
                EventHandler caption = (s, e) => rb.Text = item.Description;
                item.DescriptionChanged += caption;
                rb.Disposed += (s, e) => item.DescriptionChanged -= caption;
                HookInner(rb);
                _panel.Controls.Add(rb, i % columns, i / columns);
            }
            _panel.ResumeLayout(true);
            ShowValue();
        }

        protected override void OnEditValueChanged()
        {
            base.OnEditValueChanged();
            RaiseIndexChange();
        }

        private void RaiseIndexChange()
        {
            int index = SelectedIndex;
            if (index == _lastIndex) return;
            _lastIndex = index;
            SelectedIndexChanged?.Invoke(this, EventArgs.Empty);
            Properties.RaiseSelectedIndexChanged(this);
        }

        protected override void ShowValue()
        {
            _showing = true;
            try { foreach (RadioButton rb in _panel.Controls.OfType<RadioButton>()) rb.Checked = Equals(((RadioGroupItem)rb.Tag).Value, EditValue); }
            finally { _showing = false; }
        }
    }

    /// <summary>A push button with an image and a tool tip.</summary>
    public class SimpleButton : Button
    {
        public SimpleButton() { UseVisualStyleBackColor = true; AppearanceBinder.Bind(Appearance, this); }
        public new AppearanceObject Appearance { get; } = new AppearanceObject();
        public UserLookAndFeel LookAndFeel { get; } = new UserLookAndFeel();
        public string ToolTip { get; set; } = "";
        public ImageLocation ImageLocation { get => _imageLocation; set { _imageLocation = value; ApplyImageLocation(); } }
        private ImageLocation _imageLocation;
        public Size CalcBestSize() => GetPreferredSize(Size.Empty);

        private void ApplyImageLocation()
        {
            switch (_imageLocation)
            {
                case ImageLocation.MiddleCenter: ImageAlign = ContentAlignment.MiddleCenter; TextImageRelation = TextImageRelation.Overlay; break;
                case ImageLocation.MiddleRight: ImageAlign = ContentAlignment.MiddleRight; TextImageRelation = TextImageRelation.TextBeforeImage; break;
                case ImageLocation.TopCenter: ImageAlign = ContentAlignment.TopCenter; TextImageRelation = TextImageRelation.ImageAboveText; break;
                default: ImageAlign = ContentAlignment.MiddleLeft; TextImageRelation = TextImageRelation.ImageBeforeText; break;
            }
        }

        protected override void OnMouseEnter(EventArgs e)
        {
            base.OnMouseEnter(e);
            if (!string.IsNullOrEmpty(ToolTip)) ToolTipController.DefaultController.SetToolTip(this, ToolTip);
        }
    }

    /// <summary>A button with a drop-down menu: its arrow (or the whole button, when it acts as a drop-down) opens the menu.</summary>
    public class DropDownButton : SimpleButton
    {
        private const int ArrowWidth = 16;
        public object DropDownControl { get; set; }
        public DropDownArrowStyle DropDownArrowStyle { get; set; }
        public bool ShowArrowButton { get; set; } = true;
        public bool ActAsDropDown { get; set; }

        private bool ArrowShown => ShowArrowButton && DropDownArrowStyle != DropDownArrowStyle.Hide;
        public ViewInfo.BaseButtonViewInfo GetViewInfo() => new ViewInfo.BaseButtonViewInfo(this);

        protected override void OnPaint(PaintEventArgs pevent)
        {
            base.OnPaint(pevent);
            if (!ArrowShown) return;
            int x = Width - ArrowWidth / 2 - 1, y = Height / 2;
            pevent.Graphics.FillPolygon(Enabled ? Brushes.Black : Brushes.Gray, new[] { new Point(x - 4, y - 2), new Point(x + 4, y - 2), new Point(x, y + 2) });
            if (DropDownArrowStyle == DropDownArrowStyle.SplitButton || DropDownArrowStyle == DropDownArrowStyle.Default)
                pevent.Graphics.DrawLine(SystemPens.ControlDark, Width - ArrowWidth, 4, Width - ArrowWidth, Height - 5);
        }

        /// <summary>The arrow opens the drop-down; with no arrow shown, the whole button does.</summary>
        protected override void OnMouseUp(MouseEventArgs mevent)
        {
            if (mevent.Button == MouseButtons.Left && (ActAsDropDown || !ArrowShown || mevent.X >= Width - ArrowWidth) && ClientRectangle.Contains(mevent.Location))
            {
                ShowDropDown();
                return;
            }
            base.OnMouseUp(mevent);
        }

        protected override void OnClick(EventArgs e)
        {
            var p = PointToClient(Cursor.Position);
            if (ActAsDropDown || !ArrowShown || p.X >= Width - ArrowWidth && ClientRectangle.Contains(p)) return;
            base.OnClick(e);
        }

        internal void ShowDropDown()
        {
            var below = PointToScreen(new Point(0, Height));
            if (DropDownControl is DevExpress.XtraBars.PopupMenu menu) menu.ShowPopup(below);
            else if (DropDownControl is DevExpress.Utils.Menu.IDXDropDownControl dd) dd.Show(null, this, new Point(0, Height));
            else if (DropDownControl is ContextMenuStrip cms) cms.Show(below);
        }
    }

    /// <summary>A text label whose font, colours and alignment come from Appearance.</summary>
    public class LabelControl : Label
    {
        public LabelControl()
        {
            AutoSize = true;
            Appearance.Changed += (s, e) => ApplyAppearance();
        }
        public new AppearanceObject Appearance { get; } = new AppearanceObject();
        public BorderStyles BorderStyle { get; set; }
        public string ToolTip { get; set; } = "";

        private void ApplyAppearance()
        {
            Appearance.ApplyTo(this);
            if (Appearance.TextOptions.HAlignment != HorzAlignment.Default || Appearance.TextOptions.VAlignment != VertAlignment.Default)
                TextAlign = Appearance.TextOptions.ToContentAlignment();
        }
    }

    /// <summary>A panel with an optional border.</summary>
    public class PanelControl : Panel, ISupportInitialize
    {
        public void BeginInit() => SuspendLayout();
        public void EndInit() => ResumeLayout();
        private BorderStyles _border = BorderStyles.Default;
        public PanelControl() { AppearanceBinder.Bind(Appearance, this); base.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle; }
        public AppearanceObject Appearance { get; } = new AppearanceObject();
        public UserLookAndFeel LookAndFeel { get; } = new UserLookAndFeel();
        public new BorderStyles BorderStyle
        {
            get => _border;
            set { _border = value; base.BorderStyle = value == BorderStyles.NoBorder ? System.Windows.Forms.BorderStyle.None : System.Windows.Forms.BorderStyle.FixedSingle; }
        }
    }

    /// <summary>A panel with a caption bar.</summary>
    public class GroupControl : GroupBox, ISupportInitialize
    {
        public void BeginInit() => SuspendLayout();
        public void EndInit() => ResumeLayout();
        private bool _showCaption = true;
        private string _text = "";
        public GroupControl() { AppearanceBinder.Bind(Appearance, this); AppearanceCaption.Changed += (s, e) => Invalidate(); }
        public AppearanceObject Appearance { get; } = new AppearanceObject();
        public AppearanceObject AppearanceCaption { get; } = new AppearanceObject();
        public UserLookAndFeel LookAndFeel { get; } = new UserLookAndFeel();
        public bool ShowCaption { get => _showCaption; set { _showCaption = value; base.Text = value ? _text : ""; } }
        public override string Text { get => _text; set { _text = value ?? ""; base.Text = _showCaption ? _text : ""; } }
        public BorderStyles BorderStyle { get; set; }
        protected override void OnPaint(PaintEventArgs e)
        {
            if (AppearanceCaption.IsFontSet && Font != AppearanceCaption.Font) Font = AppearanceCaption.Font;
            base.OnPaint(e);
        }
    }

    /// <summary>A user control with the suite's appearance and look-and-feel settings.</summary>
    public class XtraUserControl : UserControl
    {
        public XtraUserControl() { AppearanceBinder.Bind(Appearance, this); }
        public AppearanceObject Appearance { get; } = new AppearanceObject();
        public UserLookAndFeel LookAndFeel { get; } = new UserLookAndFeel();

        // Mono scales a nested user control's own size when a new font reaches it, before the
        // container that is about to scale around it has grown, so its right anchor is kept
        // past the container's edge (a grid's scroll bar then lies out of sight). As on .NET,
        // that container scales the control's bounds instead, when it places the control.
        private bool _boundsLeftToContainer;
        protected override void ScaleControl(SizeF factor, BoundsSpecified specified)
        {
            if (specified == BoundsSpecified.Location && _boundsLeftToContainer) specified = BoundsSpecified.All;
            _boundsLeftToContainer = false;
            if (specified == BoundsSpecified.Size)
                for (Control p = Parent; p != null && !_boundsLeftToContainer; p = p.Parent)
                    _boundsLeftToContainer = p is ContainerControl c && c.AutoScaleMode == AutoScaleMode.Font && c.CurrentAutoScaleDimensions != c.AutoScaleDimensions;
            base.ScaleControl(factor, _boundsLeftToContainer ? BoundsSpecified.None : specified);
        }
    }

    /// <summary>A form with the suite's appearance and look-and-feel settings.</summary>
    public class XtraForm : Form
    {
        public XtraForm()
        {
            // The program's default font for the suite's controls applies to the whole form.
            if (!Equals(AppearanceObject.DefaultFont, Control.DefaultFont)) Font = AppearanceObject.DefaultFont;
            AppearanceBinder.Bind(Appearance, this);
        }
        public AppearanceObject Appearance { get; } = new AppearanceObject();
        public UserLookAndFeel LookAndFeel { get; } = new UserLookAndFeel();
    }

    /// <summary>A panel that scrolls its content.</summary>
    public class XtraScrollableControl : Panel
    {
        public XtraScrollableControl() { AutoScroll = true; AppearanceBinder.Bind(Appearance, this); }
        public AppearanceObject Appearance { get; } = new AppearanceObject();
        public UserLookAndFeel LookAndFeel { get; } = new UserLookAndFeel();
    }

    /// <summary>Two panels with a movable splitter between them.</summary>
    public class SplitContainerControl : SplitContainer, ISupportInitialize
    {
        void ISupportInitialize.BeginInit() => SuspendLayout();
        void ISupportInitialize.EndInit() => ResumeLayout();
        public SplitContainerControl() { AppearanceBinder.Bind(Appearance, this); }
        public AppearanceObject Appearance { get; } = new AppearanceObject();
        public UserLookAndFeel LookAndFeel { get; } = new UserLookAndFeel();
        public bool Horizontal { get => Orientation == Orientation.Vertical; set => Orientation = value ? Orientation.Vertical : Orientation.Horizontal; }
        public int SplitterPosition
        {
            get => SplitterDistance;
            set
            {
                int max = (Orientation == Orientation.Vertical ? Width : Height) - Panel2MinSize - SplitterWidth;
                if (value >= Panel1MinSize && value <= Math.Max(Panel1MinSize, max)) SplitterDistance = value;
            }
        }
    }

    public class HScrollBar : System.Windows.Forms.HScrollBar
    {
        public UserLookAndFeel LookAndFeel { get; } = new UserLookAndFeel();
    }

    public class VScrollBar : System.Windows.Forms.VScrollBar
    {
        public UserLookAndFeel LookAndFeel { get; } = new UserLookAndFeel();
    }

    /// <summary>A list box whose entry under the mouse is highlighted (and picked, in hot-track mode).</summary>
    public class ImageListBoxControl : ListBox, ISupportInitialize
    {
        public void BeginInit() { }
        public void EndInit() { }
        private int _hot = -1;
        public ImageListBoxControl() { DrawMode = DrawMode.OwnerDrawFixed; ItemHeight = 20; AppearanceBinder.Bind(Appearance, this); }
        public AppearanceObject Appearance { get; } = new AppearanceObject();
        public UserLookAndFeel LookAndFeel { get; } = new UserLookAndFeel();
        public HotTrackSelectMode HotTrackSelectMode { get; set; }
        public HighlightStyle HighlightedItemStyle { get; set; }

        protected override void OnDrawItem(DrawItemEventArgs e)
        {
            e.DrawBackground();
            if (e.Index < 0 || e.Index >= Items.Count) return;
            var item = Items[e.Index];
            int x = e.Bounds.X + 2;
            bool hot = e.Index == _hot && (e.State & DrawItemState.Selected) == 0;
            TextRenderer.DrawText(e.Graphics, GetItemText(item), e.Font, new Rectangle(x, e.Bounds.Y, e.Bounds.Right - x, e.Bounds.Height),
                (e.State & DrawItemState.Selected) != 0 ? SystemColors.HighlightText : hot ? SystemColors.HotTrack : e.ForeColor, TextFormatFlags.VerticalCenter | TextFormatFlags.Left);
            e.DrawFocusRectangle();
        }

        protected override void OnMouseMove(MouseEventArgs e)
        {
            base.OnMouseMove(e);
            int index = IndexFromPoint(e.Location);
            if (index == _hot) return;
            _hot = index;
            Invalidate();
            if (index >= 0 && (HotTrackSelectMode == HotTrackSelectMode.SelectItemOnHotTrack)) SelectedIndex = index;
        }

        protected override void OnMouseLeave(EventArgs e) { base.OnMouseLeave(e); _hot = -1; Invalidate(); }
    }
}

namespace DevExpress.XtraEditors.ViewInfo
{
    /// <summary>Where a button's parts are drawn.</summary>
    public class BaseButtonViewInfo
    {
        internal BaseButtonViewInfo(Control owner) { Bounds = owner.ClientRectangle; }
        public Rectangle Bounds { get; }
        public EditorButtonObjectInfoArgs ButtonInfo { get; } = new EditorButtonObjectInfoArgs();
    }

    public class EditorButtonObjectInfoArgs
    {
        public DevExpress.XtraEditors.Controls.EditorButton Button { get; } = new DevExpress.XtraEditors.Controls.EditorButton();
    }
}
