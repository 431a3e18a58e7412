// Stand-in for DevExpress.XtraBars (see the README): bar items, their links, popup menus and the
// bar manager, written from the project's callers. Items show as Windows Forms ToolStrip items
// and raise ItemClick, DownChanged and the menus' BeforePopup, Popup and CloseUp events.
using System;
using System.Collections;
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing;
using System.Linq;
using System.Windows.Forms;
using DevExpress.Utils;
using DevExpress.XtraBars.Ribbon;
using DevExpress.XtraEditors;
using DevExpress.XtraEditors.Repository;

namespace DevExpress.XtraBars
{
    public enum BarButtonStyle { Default, Check, DropDown, CheckDropDown }
    public enum BarItemVisibility { Always, Never, OnlyInCustomizing, OnlyInRuntime }
    public enum MenuDrawMode { Default, SmallImagesText, LargeImagesText }
    public enum BarItemLinkAlignment { Default, Left, Right }
    public enum BarLinkUserDefines { None = 0, PaintStyle = 1, Caption = 2, Glyph = 4 }
    public enum BarItemPaintStyle { Standard, Caption, CaptionInMenu, CaptionGlyph }

    public delegate void ItemClickEventHandler(object sender, ItemClickEventArgs e);
    public delegate void ShortcutItemClickEventHandler(object sender, ShortcutItemClickEventArgs e);
    public delegate void QueryShowPopupMenuEventHandler(object sender, QueryShowPopupMenuEventArgs e);

    public class ItemClickEventArgs : EventArgs
    {
        public ItemClickEventArgs(BarItem item, BarItemLink link) { Item = item; Link = link; }
        public BarItem Item { get; }
        public BarItemLink Link { get; }
    }

    public class ShortcutItemClickEventArgs : CancelEventArgs
    {
        public ShortcutItemClickEventArgs(BarItem item, BarShortcut shortcut) { Item = item; Shortcut = shortcut; }
        public BarItem Item { get; }
        public BarShortcut Shortcut { get; }
    }

    public class QueryShowPopupMenuEventArgs : CancelEventArgs
    {
        public QueryShowPopupMenuEventArgs(PopupMenu menu, Control control, Point position) { Menu = menu; Control = control; Position = position; }
        public PopupMenu Menu { get; }
        public Control Control { get; }
        public Point Position { get; }
    }

    public class HighlightedLinkChangedEventArgs : EventArgs
    {
        public HighlightedLinkChangedEventArgs(BarItemLink link, BarItemLink prevLink) { Link = link; PrevLink = prevLink; }
        public BarItemLink Link { get; }
        public BarItemLink PrevLink { get; }
    }

    public delegate void HighlightedLinkChangedEventHandler(object sender, HighlightedLinkChangedEventArgs e);

    public class BarShortcut
    {
        public static readonly BarShortcut Empty = new BarShortcut(Keys.None);
        public BarShortcut(Keys key) { Key = key; }
        public BarShortcut(Shortcut shortcut) : this((Keys)shortcut) { }
        public Keys Key { get; }
        internal bool IsExist => Key != Keys.None;
        public override string ToString() => IsExist ? new KeysConverter().ConvertToString(Key) : "";
    }

    /// <summary>Says where an item is placed by the designer (item and whether a group line goes before it).</summary>
    public class LinkPersistInfo
    {
        public LinkPersistInfo(BarItem item) : this(item, false) { }
        public LinkPersistInfo(BarItem item, bool beginGroup) { Item = item; BeginGroup = beginGroup; }
        public LinkPersistInfo(BarLinkUserDefines userDefine, BarItem item, bool beginGroup) : this(item, beginGroup) { }
        public LinkPersistInfo(BarLinkUserDefines userDefine, BarItem item, string caption, bool beginGroup) : this(item, beginGroup) { }
        public LinkPersistInfo(BarLinkUserDefines userDefine, BarItem item, string caption, bool beginGroup, bool mostRecentlyUsed, bool visible, int width) : this(item, beginGroup) { Visible = visible; }
        public LinkPersistInfo(BarLinkUserDefines userDefine, BarItem item, string caption, bool beginGroup, bool mostRecentlyUsed, bool visible, int width, Image glyph, BarItemPaintStyle paintStyle) : this(item, beginGroup) { Visible = visible; }
        public BarItem Item { get; }
        public bool BeginGroup { get; }
        public bool Visible { get; } = true;
    }

    /// <summary>One place where an item shows: in a page group, a menu, a sub-menu or a toolbar.</summary>
    public class BarItemLink
    {
        internal BarItemLink(BarItem item, BarItemLinkCollection owner) { Item = item; Links = owner; }
        public BarItem Item { get; }
        public BarItemLinkCollection Links { get; }
        public object LinkedObject => Links;
        /// <summary>The sub-menu or button whose drop-down holds this link, if any.</summary>
        public BarItem OwnerItem => Links?.OwnerItem;
        public bool BeginGroup { get; set; }
        public string KeyTip { get; set; } = "";
        public bool Visible { get; set; } = true;
        public string Caption => Item.Caption;
        public BarManager Manager => Item.Manager;
        public bool Enabled => Item.Enabled;
        /// <summary>The ToolStrip item that shows this link now, if it is shown.</summary>
        internal ToolStripItem View { get; set; }
        public Rectangle ScreenBounds
        {
            get
            {
                var owner = View?.Owner;
                if (View == null || View.IsDisposed || owner == null || !owner.IsHandleCreated) return Rectangle.Empty;
                return new Rectangle(owner.PointToScreen(View.Bounds.Location), View.Bounds.Size);
            }
        }
    }

    public class BarButtonItemLink : BarItemLink
    {
        internal BarButtonItemLink(BarItem item, BarItemLinkCollection owner) : base(item, owner) { }
        public new BarButtonItem Item => (BarButtonItem)base.Item;
    }

    /// <summary>The ordered links of a menu, sub-menu or group; a change tells the owner to redraw.</summary>
    public class BarItemLinkCollection : IEnumerable<BarItemLink>
    {
        private readonly List<BarItemLink> _links = new List<BarItemLink>();
        internal event EventHandler Changed;

        public BarItemLinkCollection() { }
        internal BarItemLinkCollection(BarItem owner) { OwnerItem = owner; }
        public BarItem OwnerItem { get; internal set; }
        /// <summary>The manager of the menu, group or sub-menu that holds these links.</summary>
        internal Func<BarManager> ManagerSource { get; set; }
        public int Count => _links.Count;
        public BarItemLink this[int index] => _links[index];

        public BarItemLink Add(BarItem item) => Add(item, false, "", "", true);
        public BarItemLink Add(BarItem item, bool beginGroup) => Add(item, beginGroup, "", "", true);
        public BarItemLink Add(BarItem item, string keyTip) => Add(item, false, keyTip, "", true);
        public BarItemLink Add(BarItem item, bool beginGroup, string keyTip) => Add(item, beginGroup, keyTip, "", true);
        public BarItemLink Add(BarItem item, bool beginGroup, string keyTip, string dropDownKeyTip, bool visible)
        {
            var link = item is BarButtonItem ? new BarButtonItemLink(item, this) : new BarItemLink(item, this);
            link.BeginGroup = beginGroup;
            link.KeyTip = keyTip ?? "";
            link.Visible = visible;
            _links.Add(link);
            item.LinkList.Add(link);
            // An item linked anywhere belongs to the manager there, as its shortcuts and removal do.
            var manager = ManagerSource?.Invoke() ?? OwnerItem?.Manager;
            if (item.Manager == null && manager != null) manager.Items.Add(item);
            OnChanged();
            return link;
        }

        public void RemoveAt(int index)
        {
            var link = _links[index];
            _links.RemoveAt(index);
            link.Item.LinkList.Remove(link);
            OnChanged();
        }

        public void Remove(BarItemLink link)
        {
            int index = _links.IndexOf(link);
            if (index >= 0) RemoveAt(index);
        }

        public void Clear()
        {
            for (int i = _links.Count - 1; i >= 0; i--) _links[i].Item.LinkList.Remove(_links[i]);
            _links.Clear();
            OnChanged();
        }

        internal void OnChanged() => Changed?.Invoke(this, EventArgs.Empty);
        public IEnumerator<BarItemLink> GetEnumerator() => _links.GetEnumerator();
        IEnumerator IEnumerable.GetEnumerator() => _links.GetEnumerator();
    }

    public class BarItemLinkReadOnlyCollection : IEnumerable<BarItemLink>
    {
        private readonly List<BarItemLink> _list;
        internal BarItemLinkReadOnlyCollection(List<BarItemLink> list) { _list = list; }
        public int Count => _list.Count;
        public BarItemLink this[int index] => _list[index];
        public IEnumerator<BarItemLink> GetEnumerator() => _list.GetEnumerator();
        IEnumerator IEnumerable.GetEnumerator() => _list.GetEnumerator();
    }

    /// <summary>The items that a bar manager or ribbon owns, found by index or by name.</summary>
    public class BarItems : IEnumerable<BarItem>
    {
        private readonly List<BarItem> _items = new List<BarItem>();
        private readonly BarManager _manager;
        internal BarItems(BarManager manager) { _manager = manager; }
        public int Count => _items.Count;
        public BarItem this[int index] => _items[index];
        public BarItem this[string name] => _items.FirstOrDefault(i => i.Name == name);
        public void Add(BarItem item)
        {
            if (item == null || _items.Contains(item)) return;
            _items.Add(item);
            item.Manager = _manager;
        }
        public void AddRange(BarItem[] items) { foreach (var i in items) Add(i); }
        /// <summary>Removes the item and every link to it.</summary>
        public void Remove(BarItem item)
        {
            if (!_items.Remove(item)) return;
            foreach (var link in item.LinkList.ToArray()) link.Links.Remove(link);
            item.Manager = null;
        }
        public bool Contains(BarItem item) => _items.Contains(item);
        public IEnumerator<BarItem> GetEnumerator() => _items.GetEnumerator();
        IEnumerator IEnumerable.GetEnumerator() => _items.GetEnumerator();
    }

    /// <summary>Something that fills a drop-down: a popup menu or a gallery.</summary>
    internal interface IBarDropDown
    {
        void Fill(ToolStripItemCollection items);
        void OnOpening();
        void OnClosed();
    }

    /// <summary>
    /// A command that shows as a button or menu entry wherever it is linked. Each shown copy is
    /// a ToolStrip item that follows the item's caption, glyph, state and visibility.
    /// </summary>
    [DesignTimeVisible(false)]
    public class BarItem : Component
    {
        private string _caption = "";
        private bool _enabled = true;
        private BarItemVisibility _visibility = BarItemVisibility.Always;
        private Image _glyph, _largeGlyph;
        internal readonly List<BarItemLink> LinkList = new List<BarItemLink>();
        private readonly List<ToolStripItem> _views = new List<ToolStripItem>();

        public event ItemClickEventHandler ItemClick;

        public BarItem() { Links = new BarItemLinkReadOnlyCollection(LinkList); }

        public string Name { get; set; } = "";
        public int Id { get; set; }
        public object Tag { get; set; }
        public string Description { get; set; } = "";
        public string Hint { get; set; } = "";
        public BarShortcut ItemShortcut { get; set; } = BarShortcut.Empty;
        public RibbonItemStyles RibbonStyle { get => _ribbonStyle; set { _ribbonStyle = value; Refresh(); } }
        private RibbonItemStyles _ribbonStyle = RibbonItemStyles.All;
        public BarItemPaintStyle PaintStyle { get; set; }
        public BarItemLinkAlignment Alignment { get; set; }
        public bool CloseSubMenuOnClick { get; set; } = true;
        public AppearanceObject Appearance { get; } = new AppearanceObject();
        public Font Font { get => Appearance.Font; set => Appearance.Font = value; }
        public BarItemLinkReadOnlyCollection Links { get; }
        public virtual BarManager Manager { get; set; }
        public int Width { get; set; }

        public string Caption { get => _caption; set { _caption = value ?? ""; Refresh(); } }
        public bool Enabled { get => _enabled; set { _enabled = value; Refresh(); } }
        public BarItemVisibility Visibility { get => _visibility; set { _visibility = value; Refresh(); } }
        public Image Glyph { get => _glyph; set { _glyph = value; Refresh(); } }
        public Image LargeGlyph { get => _largeGlyph; set { _largeGlyph = value; Refresh(); } }

        /// <summary>Runs the item as if the user clicked its first link.</summary>
        public virtual void PerformClick() => OnClick(LinkList.FirstOrDefault());

        internal virtual void OnClick(BarItemLink link)
        {
            if (!Enabled) return;
            var e = new ItemClickEventArgs(this, link);
            ItemClick?.Invoke(this, e);
            Manager?.RaiseItemClick(e);
        }

        internal bool IsShown => Visibility == BarItemVisibility.Always || Visibility == BarItemVisibility.OnlyInRuntime;

        internal string DisplayText => Caption.Replace("&&", "\u0001").Replace("&", "").Replace("\u0001", "&");

        /// <summary>Makes the ToolStrip item that shows this link, on a bar or in a menu.</summary>
        internal virtual ToolStripItem CreateView(BarItemLink link, bool inMenu)
        {
            ToolStripItem view = inMenu ? new ToolStripMenuItem() : (ToolStripItem)new ToolStripButton();
            view.Click += (s, e) => OnClick(link);
            return Track(view, link);
        }

        internal ToolStripItem Track(ToolStripItem view, BarItemLink link)
        {
            view.Tag = link;
            if (link != null)
            {
                link.View = view;
                view.MouseEnter += (s, e) => Manager?.OnHighlight(link);
                view.MouseLeave += (s, e) => Manager?.OnHighlight(null);
            }
            _views.Add(view);
            view.Disposed += (s, e) => _views.Remove(view);
            UpdateView(view);
            return view;
        }

        /// <summary>Copies the item's state onto all its shown copies.</summary>
        protected void Refresh()
        {
            foreach (var view in _views.ToArray())
            {
                UpdateView(view);
                if (view.Owner?.Tag is RibbonPageGroup) RibbonControl.FitStrip(view.Owner);
                else view.Owner?.PerformLayout();
            }
        }

        internal virtual void UpdateView(ToolStripItem view)
        {
            var link = view.Tag as BarItemLink;
            bool large = (RibbonStyle & RibbonItemStyles.Large) != 0 && (RibbonStyle & RibbonItemStyles.SmallWithText) == 0 && !(view.Owner is ToolStripDropDown);
            view.Text = DisplayText;
            view.Enabled = Enabled;
            view.Visible = IsShown && (link == null || link.Visible);
            view.Image = large ? (LargeGlyph ?? Glyph) : (Glyph ?? LargeGlyph);
            // An item with no hint shows no tool tip.
            view.AutoToolTip = false;
            view.ToolTipText = Hint;
            view.DisplayStyle = view.Image == null ? ToolStripItemDisplayStyle.Text
                : string.IsNullOrEmpty(view.Text) || PaintStyle == BarItemPaintStyle.Standard && (RibbonStyle & RibbonItemStyles.SmallWithoutText) != 0 && RibbonStyle != RibbonItemStyles.All ? ToolStripItemDisplayStyle.Image
                : ToolStripItemDisplayStyle.ImageAndText;
            view.TextImageRelation = large ? TextImageRelation.ImageAboveText : TextImageRelation.ImageBeforeText;
            if (Appearance.IsFontSet) view.Font = Appearance.Font;
            if (view is ToolStripMenuItem mi && ItemShortcut.IsExist) mi.ShortcutKeyDisplayString = ItemShortcut.ToString();
        }

        protected override void Dispose(bool disposing)
        {
            if (disposing)
            {
                foreach (var link in LinkList.ToArray()) link.Links.Remove(link);
                Manager?.Items.Remove(this);
            }
            base.Dispose(disposing);
        }
    }

    /// <summary>A button that can stay pressed (check style, grouped by GroupIndex) or drop down a menu.</summary>
    public class BarBaseButtonItem : BarItem
    {
        private bool _down;
        private BarButtonStyle _buttonStyle;

        public event ItemClickEventHandler DownChanged;

        public int GroupIndex { get; set; }
                public bool ActAsDropDown { get; set; }
        public BarButtonStyle ButtonStyle { get => _buttonStyle; set { _buttonStyle = value; Refresh(); } }

        public bool Down
        {
            get => _down;
            set
            {
                if (_down == value) return;
                _down = value;
                if (value && GroupIndex > 0) ReleaseGroup();
                Refresh();
                DownChanged?.Invoke(this, new ItemClickEventArgs(this, LinkList.FirstOrDefault()));
            }
        }

        private bool IsCheck => ButtonStyle == BarButtonStyle.Check || ButtonStyle == BarButtonStyle.CheckDropDown;

        private void ReleaseGroup()
        {
            IEnumerable<BarItem> peers = Manager?.Items ?? (IEnumerable<BarItem>)Array.Empty<BarItem>();
            foreach (var peer in peers.OfType<BarBaseButtonItem>().Where(p => p != this && p.GroupIndex == GroupIndex && p.Down).ToArray())
                peer.Down = false;
        }

        internal override void OnClick(BarItemLink link)
        {
            if (!Enabled) return;
            if (IsCheck)
            {
                // A check button in a group stays down when clicked again.
                if (GroupIndex > 0 && _down) { }
                else Down = !_down;
            }
            base.OnClick(link);
        }

        internal override void UpdateView(ToolStripItem view)
        {
            base.UpdateView(view);
            if (view is ToolStripButton b) b.Checked = _down;
            else if (view is ToolStripMenuItem m) m.Checked = _down;
        }
    }

    public class BarButtonItem : BarBaseButtonItem
    {
        private object _dropDown;

        public BarButtonItem() { }
        public BarButtonItem(BarManager manager, string caption) { Caption = caption; manager?.Items.Add(this); }

        /// <summary>The menu or gallery that drops down from this button.</summary>
        public object DropDownControl { get => _dropDown; set { _dropDown = value; Refresh(); } }

        internal override ToolStripItem CreateView(BarItemLink link, bool inMenu)
        {
            var dropDown = ButtonStyle == BarButtonStyle.DropDown || ButtonStyle == BarButtonStyle.CheckDropDown ? _dropDown as IBarDropDown : null;
            if (dropDown == null) return base.CreateView(link, inMenu);
            ToolStripDropDownItem view;
            if (inMenu) view = new ToolStripMenuItem();
            else if (ActAsDropDown) view = new ToolStripDropDownButton();
            else view = new ToolStripSplitButton();
            if (view is ToolStripSplitButton split) split.ButtonClick += (s, e) => OnClick(link);
            else if (inMenu) view.Click += (s, e) => { if (!view.HasDropDownItems || view.DropDownItems.Count <= 1) OnClick(link); };
            BarDropDowns.Attach(view, dropDown);
            return Track(view, link);
        }
    }

    /// <summary>A sub-menu: its links drop down, and Popup and CloseUp are raised as it opens and closes.</summary>
    public class BarSubItem : BarItem
    {
        public BarSubItem()
        {
            ItemLinks = new BarItemLinkCollection(this);
            LinksPersistInfo = new LinksInfo(ItemLinks);
        }
        public BarSubItem(BarManager manager, string caption) : this() { Caption = caption; manager?.Items.Add(this); }

        public event EventHandler Popup;
        public event EventHandler CloseUp;
        /// <summary>Raised as the sub-menu opens, before Popup, so its links can be made then.</summary>
        public event EventHandler GetItemData;

        public BarItemLinkCollection ItemLinks { get; }
        public LinksInfo LinksPersistInfo { get; }
        public MenuDrawMode MenuDrawMode { get; set; }
        public int SmallWithTextWidth { get; set; }

        public BarItemLink AddItem(BarItem item) => ItemLinks.Add(item);
        public void ClearLinks() => ItemLinks.Clear();

        internal override void OnClick(BarItemLink link) { }

        internal override ToolStripItem CreateView(BarItemLink link, bool inMenu)
        {
            ToolStripDropDownItem view = inMenu ? new ToolStripMenuItem() : (ToolStripDropDownItem)new ToolStripDropDownButton();
            BarDropDowns.Attach(view, new SubItemDropDown(this));
            return Track(view, link);
        }

        private sealed class SubItemDropDown : IBarDropDown
        {
            private readonly BarSubItem _owner;
            public SubItemDropDown(BarSubItem owner) { _owner = owner; }
            public void OnOpening()
            {
                _owner.GetItemData?.Invoke(_owner, EventArgs.Empty);
                _owner.Popup?.Invoke(_owner, EventArgs.Empty);
            }
            public void Fill(ToolStripItemCollection items) => BarDropDowns.FillLinks(items, _owner.ItemLinks);
            public void OnClosed() => _owner.CloseUp?.Invoke(_owner, EventArgs.Empty);
        }
    }

    /// <summary>The designer's list of links for a menu: AddRange adds them in order.</summary>
    public class LinksInfo
    {
        private readonly BarItemLinkCollection _links;
        internal LinksInfo(BarItemLinkCollection links) { _links = links; }
        public void Add(LinkPersistInfo info) => _links.Add(info.Item, info.BeginGroup, "", "", info.Visible);
        public void AddRange(LinkPersistInfo[] infos) { foreach (var i in infos) Add(i); }
    }

    /// <summary>A text shown on a bar.</summary>
    public class BarStaticItem : BarItem
    {
        public StringAlignment TextAlignment { get; set; }
        public bool AutoSize { get; set; } = true;
        internal override void OnClick(BarItemLink link) { }
        internal override ToolStripItem CreateView(BarItemLink link, bool inMenu) => Track(new ToolStripLabel(), link);
    }

    /// <summary>A list entry on a bar; the project only places it.</summary>
    public class BarListItem : BarItem
    {
        internal override void OnClick(BarItemLink link) { }
    }

    /// <summary>Several buttons shown side by side as one item.</summary>
    public class BarButtonGroup : BarItem
    {
        public BarButtonGroup() { ItemLinks = new BarItemLinkCollection(this); }
        public BarItemLinkCollection ItemLinks { get; }
        public MenuDrawMode MenuDrawMode { get; set; }
        internal override void OnClick(BarItemLink link) { }
    }

    /// <summary>An editor (check box, combo box, text box...) shown on a bar; its value is EditValue.</summary>
    public class BarEditItem : BarItem
    {
        private object _editValue;
        private RepositoryItem _edit;
        public event EventHandler EditValueChanged;

        public RepositoryItem Edit { get => _edit; set { _edit = value; Refresh(); } }
        public object EditValue
        {
            get => _editValue;
            set
            {
                if (Equals(_editValue, value)) return;
                _editValue = value;
                Refresh();
                EditValueChanged?.Invoke(this, EventArgs.Empty);
            }
        }

        internal override void OnClick(BarItemLink link) { }

        internal override ToolStripItem CreateView(BarItemLink link, bool inMenu)
        {
            if (_edit == null) return base.CreateView(link, inMenu);
            BaseEdit editor = _edit.CreateEditor();
            // A new view takes the item's value without raising EditValueChanged: the value did not change.
            editor.SetInitialValue(_editValue);
            editor.Width = Width > 0 ? Width : 110;
            editor.BackColor = SystemColors.Control;
            editor.EditValueChanged += (s, e) => EditValue = editor.EditValue;
            var host = new ToolStripControlHost(editor) { AutoSize = false, Width = editor.Width, Height = editor.Height };
            return Track(host, link);
        }

        internal override void UpdateView(ToolStripItem view)
        {
            var link = view.Tag as BarItemLink;
            view.Enabled = Enabled;
            view.Visible = IsShown && (link == null || link.Visible);
            if (view is ToolStripControlHost host && host.Control is BaseEdit editor)
            {
                if (!Equals(editor.EditValue, _editValue)) editor.EditValue = _editValue;
                if (editor is CheckEdit check && !string.IsNullOrEmpty(Caption) && string.IsNullOrEmpty(check.Properties.Caption)) check.Text = Caption;
            }
            else base.UpdateView(view);
        }
    }

    /// <summary>Builds and refreshes drop-down ToolStrip items for links, sub-menus and menus.</summary>
    internal static class BarDropDowns
    {
        /// <summary>Adds one ToolStrip item per visible link, with a separator where a group begins.</summary>
        public static void FillLinks(ToolStripItemCollection items, IEnumerable<BarItemLink> links)
        {
            foreach (var link in links)
            {
                if (link.Item is BarButtonGroup group) { FillLinks(items, group.ItemLinks); continue; }
                if (link.BeginGroup && items.Count > 0) items.Add(new ToolStripSeparator());
                items.Add(link.Item.CreateView(link, true));
            }
        }

        /// <summary>Rebuilds the drop-down each time it opens, after the owner's Popup event ran.</summary>
        public static void Attach(ToolStripDropDownItem view, IBarDropDown source)
        {
            // A placeholder keeps the arrow working while the list is still empty.
            view.DropDownItems.Add(new ToolStripMenuItem("") { Visible = false });
            view.DropDownOpening += (s, e) =>
            {
                source.OnOpening();
                Clear(view.DropDownItems);
                source.Fill(view.DropDownItems);
                if (view.DropDownItems.Count == 0) view.DropDownItems.Add(new ToolStripMenuItem("") { Visible = false });
            };
            view.DropDownClosed += (s, e) => source.OnClosed();
        }

        public static void Clear(ToolStripItemCollection items)
        {
            var old = items.Cast<ToolStripItem>().ToArray();
            items.Clear();
            foreach (var item in old) item.Dispose();
        }
    }

    /// <summary>
    /// A context menu of bar items. ShowPopup raises BeforePopup, builds the menu from its links
    /// (so links added in BeforePopup show) and opens it; CloseUp is raised when it closes.
    /// </summary>
    public class PopupMenu : Component, IBarDropDown, DevExpress.Utils.Menu.IDXDropDownControl, ISupportInitialize
    {
        private ContextMenuStrip _strip;
        private BarManager _manager;

        public PopupMenu() { ItemLinks = new BarItemLinkCollection { ManagerSource = () => _manager }; LinksPersistInfo = new LinksInfo(ItemLinks); }
        public PopupMenu(IContainer container) : this() { container?.Add(this); }
        public PopupMenu(BarManager manager) : this() { Manager = manager; }

        public event CancelEventHandler BeforePopup;
        public event EventHandler Popup;
        public event EventHandler CloseUp;

        public string Name { get; set; } = "";
        public BarItemLinkCollection ItemLinks { get; }
        public LinksInfo LinksPersistInfo { get; }
        public string MenuCaption { get; set; } = "";
        public bool ShowCaption { get; set; }
        public MenuDrawMode MenuDrawMode { get; set; }
        public RibbonControl Ribbon { get => (_manager as RibbonBarManager)?.Ribbon; set => _manager = value?.Manager; }
        public BarManager Manager { get => _manager; set => _manager = value; }
        public bool Visible => _strip != null && _strip.Visible;

        public BarItemLink AddItem(BarItem item) => ItemLinks.Add(item);
        public void ClearLinks() => ItemLinks.Clear();
        public void BeginInit() { }
        public void EndInit() { }

        void IBarDropDown.OnOpening()
        {
            BeforePopup?.Invoke(this, new CancelEventArgs());
            Popup?.Invoke(this, EventArgs.Empty);
        }
        void IBarDropDown.Fill(ToolStripItemCollection items)
        {
            if (ShowCaption && MenuCaption.Length > 0) { items.Add(new ToolStripLabel(MenuCaption) { Font = new Font(Control.DefaultFont, FontStyle.Bold) }); items.Add(new ToolStripSeparator()); }
            BarDropDowns.FillLinks(items, ItemLinks);
        }
        void IBarDropDown.OnClosed() => CloseUp?.Invoke(this, EventArgs.Empty);

        /// <summary>Opens the menu at a screen point.</summary>
        public void ShowPopup(Point screenPoint)
        {
            var e = new CancelEventArgs();
            BeforePopup?.Invoke(this, e);
            if (e.Cancel) return;
            if (_strip == null)
            {
                _strip = new ContextMenuStrip();
                _strip.Closed += (s, a) => CloseUp?.Invoke(this, EventArgs.Empty);
            }
            BarDropDowns.Clear(_strip.Items);
            ((IBarDropDown)this).Fill(_strip.Items);
            if (_strip.Items.Count == 0) return;
            _strip.Show(screenPoint);
            Popup?.Invoke(this, EventArgs.Empty);
        }

        public void ShowPopup(BarManager manager, Point screenPoint) { Manager = manager; ShowPopup(screenPoint); }
        internal void HidePopup() => _strip?.Close();

        void DevExpress.Utils.Menu.IDXDropDownControl.Show(DevExpress.Utils.Menu.IDXMenuManager manager, Control control, Point pos) => ShowPopup(control.PointToScreen(pos));
        void DevExpress.Utils.Menu.IDXDropDownControl.Hide() => HidePopup();

        protected override void Dispose(bool disposing)
        {
            if (disposing) _strip?.Dispose();
            base.Dispose(disposing);
        }
    }

    /// <summary>The colours and looks shared by a manager's bars.</summary>
    public class BarAndDockingController : Component, ISupportInitialize
    {
        public BarAndDockingController() { }
        public BarAndDockingController(IContainer container) : this() { container?.Add(this); }
        public void BeginInit() { }
        public void EndInit() { }
    }

    /// <summary>The edge strips that a manager docks on its form; they take no room when empty.</summary>
    public class BarDockControl : Control
    {
        public BarDockControl() { Size = Size.Empty; }
        public BarManager Manager { get; set; }
    }

    public class BarDockControls : IEnumerable<BarDockControl>
    {
        private readonly List<BarDockControl> _list = new List<BarDockControl>();
        private readonly BarManager _manager;
        internal BarDockControls(BarManager manager) { _manager = manager; }
        public void Add(BarDockControl control) { control.Manager = _manager; _list.Add(control); }
        public int Count => _list.Count;
        public IEnumerator<BarDockControl> GetEnumerator() => _list.GetEnumerator();
        IEnumerator IEnumerable.GetEnumerator() => _list.GetEnumerator();
    }

    /// <summary>
    /// Owns the bar items of a form or user control, runs their shortcuts and opens the popup
    /// menus bound to controls by SetPopupContextMenu (raising QueryShowPopupMenu first).
    /// </summary>
    public class BarManager : Component, ISupportInitialize
    {
        private Control _form;
        private readonly Dictionary<Control, PopupMenu> _contextMenus = new Dictionary<Control, PopupMenu>();

        public BarManager() { Items = new BarItems(this); DockControls = new BarDockControls(this); }
        public BarManager(IContainer container) : this() { container?.Add(this); }

        public event ItemClickEventHandler ItemClick;
        public event ShortcutItemClickEventHandler ShortcutItemClick;
        public event QueryShowPopupMenuEventHandler QueryShowPopupMenu;

        public BarItems Items { get; }
        public BarDockControls DockControls { get; }
        public RepositoryItemCollection RepositoryItems { get; } = new RepositoryItemCollection();
        public int MaxItemId { get; set; }
        public BarAndDockingController Controller { get; set; }

        /// <summary>The form or control whose keys run the items' shortcuts.</summary>
        public Control Form
        {
            get => _form;
            set
            {
                if (_form == value) return;
                if (_form != null) _form.KeyDown -= Form_KeyDown;
                _form = value;
                if (_form != null)
                {
                    if (_form is Form f) f.KeyPreview = true;
                    _form.KeyDown += Form_KeyDown;
                }
            }
        }

        private void Form_KeyDown(object sender, KeyEventArgs e)
        {
            if (ProcessShortcut(e.KeyData)) { e.Handled = true; e.SuppressKeyPress = true; }
        }

        /// <summary>Runs the enabled, shown item whose shortcut is the key, unless a handler cancels it.</summary>
        internal bool ProcessShortcut(Keys keys)
        {
            if (keys == Keys.None) return false;
            var item = Items.FirstOrDefault(i => i.ItemShortcut.Key == keys && i.Enabled && i.IsShown);
            if (item == null) return false;
            var e = new ShortcutItemClickEventArgs(item, item.ItemShortcut);
            ShortcutItemClick?.Invoke(this, e);
            if (e.Cancel) return false;
            item.PerformClick();
            return true;
        }

        internal void RaiseItemClick(ItemClickEventArgs e) => ItemClick?.Invoke(this, e);

        public event HighlightedLinkChangedEventHandler HighlightedLinkChanged;
        private BarItemLink _highlighted;
        internal void OnHighlight(BarItemLink link)
        {
            if (link == _highlighted) return;
            var prev = _highlighted;
            _highlighted = link;
            HighlightedLinkChanged?.Invoke(this, new HighlightedLinkChangedEventArgs(link, prev));
        }

        /// <summary>Opens the menu on a right click on the control.</summary>
        public void SetPopupContextMenu(Control control, PopupMenu menu)
        {
            if (_contextMenus.ContainsKey(control)) _contextMenus[control] = menu;
            else
            {
                _contextMenus.Add(control, menu);
                control.MouseUp += Control_MouseUp;
            }
        }

        private void Control_MouseUp(object sender, MouseEventArgs e)
        {
            if (e.Button != MouseButtons.Right) return;
            var control = (Control)sender;
            if (!_contextMenus.TryGetValue(control, out var menu) || menu == null) return;
            var q = new QueryShowPopupMenuEventArgs(menu, control, control.PointToScreen(e.Location));
            QueryShowPopupMenu?.Invoke(this, q);
            if (!q.Cancel) menu.ShowPopup(q.Position);
        }

        public void CloseMenus()
        {
            foreach (var menu in _contextMenus.Values) menu?.HidePopup();
        }

        public void ForceInitialize() { }
        public void BeginInit() { }
        public void EndInit() { }
        public void BeginUpdate() { }
        public void EndUpdate() { }
    }
}
