// Stand-in for DevExpress.Utils, DevExpress.Utils.Drawing, DevExpress.Utils.Menu,
// DevExpress.LookAndFeel, DevExpress.Skins and DevExpress.Data (see the README): appearance,
// format and tool-tip types, written from the project's callers on plain Windows Forms.
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;

namespace DevExpress.Utils
{
    public enum DefaultBoolean { True, False, Default }
    public enum HorzAlignment { Default, Near, Center, Far }
    public enum VertAlignment { Default, Top, Center, Bottom }
    public enum WordWrap { Default, Wrap, NoWrap }
    public enum Trimming { Default, None, Character, Word, EllipsisCharacter, EllipsisWord, EllipsisPath }
    public enum FormatType { None, Numeric, DateTime, Custom }
    public enum Locations { Default, Left, Top, Right, Bottom }
    public enum EditorShowMode { Default, MouseDown, MouseUp, Click, MouseDownFocused }
    public enum ToolTipType { Default, Standard, SuperTip, Flyout }
    public enum ToolTipLocation { Default, BottomLeft, BottomCenter, BottomRight, TopLeft, TopCenter, TopRight, LeftTop, LeftCenter, LeftBottom, RightTop, RightCenter, RightBottom }

    /// <summary>Formats a value for display: a format string, or a provider such as a NumberFormatInfo.</summary>
    public class FormatInfo
    {
        public FormatType FormatType { get; set; }
        public string FormatString { get; set; } = "";
        public IFormatProvider Format { get; set; }

        public string GetDisplayText(object value)
        {
            if (value == null || value == DBNull.Value) return "";
            if (FormatType != FormatType.None && !string.IsNullOrEmpty(FormatString) && value is IFormattable f)
                return f.ToString(FormatString, Format);
            if (FormatType != FormatType.None && !string.IsNullOrEmpty(FormatString) && FormatString.Contains("{"))
                return string.Format(Format, FormatString, value);
            return Convert.ToString(value, Format ?? System.Globalization.CultureInfo.CurrentCulture);
        }
    }

    public class TextOptions
    {
        public HorzAlignment HAlignment { get; set; }
        public VertAlignment VAlignment { get; set; }
        public WordWrap WordWrap { get; set; }
        public Trimming Trimming { get; set; }

        internal ContentAlignment ToContentAlignment()
        {
            int row = VAlignment == VertAlignment.Top ? 0 : VAlignment == VertAlignment.Bottom ? 2 : 1;
            int col = HAlignment == HorzAlignment.Far ? 2 : HAlignment == HorzAlignment.Center ? 1 : 0;
            return (ContentAlignment)(1 << (row * 4 + col));
        }

        internal DataGridViewContentAlignment ToGridAlignment()
        {
            return (DataGridViewContentAlignment)(int)ToContentAlignment();
        }
    }

    public class AppearanceOptions
    {
        public bool UseBackColor { get; set; }
        public bool UseFont { get; set; }
        public bool UseTextOptions { get; set; }
        public bool UseBorderColor { get; set; }
    }

    /// <summary>Colours, font and text layout of one visual element; empty values mean "not set".</summary>
    public class AppearanceObject
    {
        private Color _backColor, _foreColor, _borderColor;
        private Font _font;
        public static Font DefaultFont { get; set; } = Control.DefaultFont;

        public event EventHandler Changed;
        public AppearanceOptions Options { get; } = new AppearanceOptions();
        public TextOptions TextOptions { get; } = new TextOptions();
        public Color BackColor { get => _backColor; set { _backColor = value; Options.UseBackColor = !value.IsEmpty; OnChanged(); } }
        public Color ForeColor { get => _foreColor; set { _foreColor = value; OnChanged(); } }
        public Color BorderColor { get => _borderColor; set { _borderColor = value; Options.UseBorderColor = !value.IsEmpty; OnChanged(); } }
        public Font Font { get => _font ?? DefaultFont; set { _font = value; Options.UseFont = value != null; OnChanged(); } }
        public Image Image { get; set; }
        internal bool IsFontSet => _font != null;

        internal void Assign(AppearanceObject source)
        {
            _backColor = source._backColor; _foreColor = source._foreColor; _borderColor = source._borderColor; _font = source._font;
            TextOptions.HAlignment = source.TextOptions.HAlignment; TextOptions.VAlignment = source.TextOptions.VAlignment;
            OnChanged();
        }
        protected void OnChanged() => Changed?.Invoke(this, EventArgs.Empty);

        /// <summary>Copies the colours and font that are set onto a Windows Forms control.</summary>
        internal void ApplyTo(Control control)
        {
            if (!_backColor.IsEmpty) control.BackColor = _backColor;
            if (!_foreColor.IsEmpty) control.ForeColor = _foreColor;
            if (_font != null) control.Font = _font;
        }
    }

    /// <summary>The normal, hovered, pressed and disabled looks of one element.</summary>
    public class StateAppearances
    {
        public AppearanceObject Normal { get; } = new AppearanceObject();
        public AppearanceObject Hovered { get; } = new AppearanceObject();
        public AppearanceObject Pressed { get; } = new AppearanceObject();
        public AppearanceObject Disabled { get; } = new AppearanceObject();
    }

    public class ToolTipControlInfo
    {
        public ToolTipControlInfo(object obj, string text) { Object = obj; Text = text; }
        public object Object { get; }
        public string Text { get; }
    }

    public class ToolTipControllerGetActiveObjectInfoEventArgs : EventArgs
    {
        public ToolTipControllerGetActiveObjectInfoEventArgs(object selectedObject) { SelectedObject = selectedObject; }
        public object SelectedObject { get; }
        public ToolTipControlInfo Info { get; set; }
    }

    /// <summary>Shows tool tips for controls, through a Windows Forms ToolTip.</summary>
    public class ToolTipController : Component
    {
        private readonly ToolTip _tip = new ToolTip();
        private static ToolTipController _default;
        public static ToolTipController DefaultController => _default ?? (_default = new ToolTipController());

        public ToolTipController() { }
        public ToolTipController(IContainer container) : this() { container?.Add(this); }

        public event EventHandler<ToolTipControllerGetActiveObjectInfoEventArgs> GetActiveObjectInfo;

        public DefaultBoolean CloseOnClick { get; set; }
        public int InitialDelay { get => _tip.InitialDelay; set => _tip.InitialDelay = value; }
        public bool Rounded { get; set; }
        public bool ShowBeak { get; set; }
        public ToolTipLocation ToolTipLocation { get; set; }
        public ToolTipType ToolTipType { get; set; }

        public void SetToolTip(Control control, string text) => _tip.SetToolTip(control, text);
        public void SetAllowHtmlText(Control control, DefaultBoolean value) { }

        public void ShowHint(string text, Point screenPoint)
        {
            var form = Form.ActiveForm;
            if (form == null) return;
            _tip.Show(text, form, form.PointToClient(screenPoint), 5000);
        }
        public void ShowHint(string text, ToolTipLocation location, Point screenPoint) => ShowHint(text, screenPoint);
        public void ShowHint(string text, Control control)
        {
            if (control != null) _tip.Show(text, control, 0, control.Height, 5000);
        }
        public void HideHint()
        {
            var form = Form.ActiveForm;
            if (form != null) _tip.Hide(form);
        }

        protected override void Dispose(bool disposing)
        {
            if (disposing) _tip.Dispose();
            base.Dispose(disposing);
        }
    }

    /// <summary>The designer component that gives a form's controls the default tool-tip controller.</summary>
    public class DefaultToolTipController : Component
    {
        public DefaultToolTipController() { }
        public DefaultToolTipController(IContainer container) : this() { container?.Add(this); }
        public ToolTipController DefaultController => ToolTipController.DefaultController;
        public void SetAllowHtmlText(Control control, DefaultBoolean value) { }
        public void SetToolTip(Control control, string text) => DefaultController.SetToolTip(control, text);
    }
}

namespace DevExpress.Utils.Drawing
{
    public class ObjectInfoArgs
    {
        public Rectangle Bounds { get; set; }
        public Graphics Graphics { get; set; }
    }

    public class SortedShapeObjectInfoArgs : ObjectInfoArgs
    {
        public DevExpress.Data.ColumnSortOrder Ascending { get; set; }
    }

    public class DrawElementInfo
    {
        public DrawElementInfo(ObjectInfoArgs elementInfo) { ElementInfo = elementInfo; }
        public ObjectInfoArgs ElementInfo { get; }
        public bool Visible { get; set; } = true;
    }

    public class DrawElementInfoCollection : System.Collections.ObjectModel.Collection<DrawElementInfo> { }

    /// <summary>A column header being drawn: its caption and the glyphs drawn inside it.</summary>
    public class HeaderObjectInfoArgs : ObjectInfoArgs
    {
        public string Caption { get; set; }
        public DrawElementInfoCollection InnerElements { get; } = new DrawElementInfoCollection();
        public Rectangle CaptionRect { get; set; }
        public AppearanceObject Appearance { get; } = new AppearanceObject();
    }

    /// <summary>Lays out a header: the caption takes the bounds less the glyphs still in it.</summary>
    public class ObjectPainter
    {
        public void CalcObjectBounds(ObjectInfoArgs info)
        {
            if (info is HeaderObjectInfoArgs header)
            {
                int glyphs = 0;
                foreach (var element in header.InnerElements) if (element.Visible) glyphs += 12;
                header.CaptionRect = new Rectangle(header.Bounds.X + 2, header.Bounds.Y, Math.Max(0, header.Bounds.Width - 4 - glyphs), header.Bounds.Height);
            }
        }
    }
}

namespace DevExpress.Utils.Menu
{
    /// <summary>A control that can drop down below a button.</summary>
    public interface IDXDropDownControl
    {
        void Show(IDXMenuManager manager, Control control, Point pos);
        void Hide();
        bool Visible { get; }
    }

    public interface IDXMenuManager { }
}

namespace DevExpress.LookAndFeel
{
    public enum LookAndFeelStyle { Flat, UltraFlat, Style3D, Office2003, WindowsXP, Skin }

    public class UserLookAndFeel
    {
        public static UserLookAndFeel Default { get; } = new UserLookAndFeel();
        public LookAndFeelStyle Style { get; set; } = LookAndFeelStyle.Skin;
        public bool UseDefaultLookAndFeel { get; set; } = true;
    }

    public class DefaultLookAndFeel : Component
    {
        public DefaultLookAndFeel() { }
        public DefaultLookAndFeel(IContainer container) : this() { container?.Add(this); }
        public UserLookAndFeel LookAndFeel => UserLookAndFeel.Default;
    }
}

namespace DevExpress.Skins
{
    public static class CommonColors
    {
        public const string Control = "Control";
    }

    public class SkinColors
    {
        public Color this[string name]
        {
            get { return SystemColors.Control; }
        }
    }

    /// <summary>The colours of the look in use: here the system colours.</summary>
    public class Skin
    {
        public SkinColors Colors { get; } = new SkinColors();
    }

    public static class CommonSkins
    {
        private static readonly Skin _skin = new Skin();
        public static Skin GetSkin(DevExpress.LookAndFeel.UserLookAndFeel lookAndFeel) => _skin;
    }
}

namespace DevExpress.Data
{
    public enum ColumnSortOrder { None, Ascending, Descending }
}
