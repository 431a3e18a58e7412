// Stand-in for DevExpress.XtraBars.Ribbon (see the README): the ribbon form, the ribbon with its
// pages, groups and quick-access toolbar, key tips and the gallery drop-down, written from the
// project's callers. Pages show as tabs, each group as a captioned ToolStrip of its links.
using System;
using System.Collections;
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing;
using System.Linq;
using System.Windows.Forms;
using DevExpress.Utils;
using DevExpress.XtraEditors.Repository;

namespace DevExpress.XtraBars.Ribbon
{
    [Flags]
    public enum RibbonItemStyles { Default = 0, Large = 1, SmallWithText = 2, SmallWithoutText = 4, All = 7 }
    public enum RibbonKeyTipMode { None = 0, ControllingRibbon = 1, ItemKeyTips = 2 }
    public enum ShowPageHeadersMode { Default, Show, ShowOnMultiplePages, Hide }
    public enum RibbonQuickAccessToolbarLocation { Default, Above, Below, Hidden }
    public enum RibbonControlStyle { Default, Office2007, Office2010, Office2013, MacOffice }

    public class RibbonCustomizationMenuEventArgs : EventArgs
    {
        public bool ShowCustomizationMenu { get; set; } = true;
    }

    /// <summary>The bar manager behind a ribbon: it holds the ribbon's items and runs their shortcuts.</summary>
    public class RibbonBarManager : BarManager
    {
        internal RibbonBarManager(RibbonControl ribbon) { Ribbon = ribbon; }
        public RibbonControl Ribbon { get; }
    }

    /// <summary>A form with a ribbon across its top.</summary>
    public class RibbonForm : DevExpress.XtraEditors.XtraForm
    {
        public RibbonControl Ribbon { get; set; }
        public DefaultBoolean AllowFormGlass { get; set; }

        protected override void OnControlAdded(ControlEventArgs e)
        {
            base.OnControlAdded(e);
            if (e.Control is RibbonControl ribbon && Ribbon == null) Ribbon = ribbon;
        }
    }

    public class RibbonPageGroupItemLinkCollection : BarItemLinkCollection
    {
        internal RibbonPageGroupItemLinkCollection(RibbonPageGroup group) { PageGroup = group; }
        public RibbonPageGroup PageGroup { get; }
    }

    /// <summary>A captioned group of links on a ribbon page.</summary>
    public class RibbonPageGroup : Component
    {
        private string _text = "";
        private bool _visible = true;

        public RibbonPageGroup()
        {
            ItemLinks = new RibbonPageGroupItemLinkCollection(this) { ManagerSource = () => Ribbon?.Manager };
            ItemLinks.Changed += (s, e) => Ribbon?.ScheduleRebuild();
        }
        public RibbonPageGroup(string text) : this() { _text = text ?? ""; }

        public RibbonPageGroupItemLinkCollection ItemLinks { get; }
        public string Name { get; set; } = "";
        public string KeyTip { get; set; } = "";
        public bool AllowMinimize { get; set; } = true;
        public bool AllowTextClipping { get; set; } = true;
        public bool ShowCaptionButton { get; set; } = true;
        public RibbonPage Page { get; internal set; }
        public RibbonControl Ribbon => Page?.Ribbon;
        public string Text { get => _text; set { if (_text == (value ?? "")) return; _text = value ?? ""; Ribbon?.ScheduleRebuild(); } }
        public bool Visible { get => _visible; set { if (_visible == value) return; _visible = value; Ribbon?.ScheduleRebuild(); } }
    }

    public class RibbonPageGroupCollection : Collection<RibbonPageGroup>
    {
        private readonly RibbonPage _page;
        internal RibbonPageGroupCollection(RibbonPage page) { _page = page; }
        public void AddRange(RibbonPageGroup[] groups) { foreach (var g in groups) Add(g); }
        public RibbonPageGroup this[string name] => this.FirstOrDefault(g => g.Name == name);
        protected override void Inserted(RibbonPageGroup item) { item.Page = _page; _page.Ribbon?.ScheduleRebuild(); }
        protected override void Removed(RibbonPageGroup item) { item.Page = null; _page.Ribbon?.ScheduleRebuild(); }
    }

    /// <summary>A ribbon tab.</summary>
    public class RibbonPage : Component
    {
        private string _text = "";
        private bool _visible = true;
        public RibbonPage() { Groups = new RibbonPageGroupCollection(this); }
        public RibbonPage(string text) : this() { _text = text ?? ""; }
        public RibbonPageGroupCollection Groups { get; }
        public string Name { get; set; } = "";
        public string KeyTip { get; set; } = "";
        public object Tag { get; set; }
        public RibbonControl Ribbon { get; internal set; }
        public string Text { get => _text; set { if (_text == (value ?? "")) return; _text = value ?? ""; Ribbon?.ScheduleRebuild(); } }
        public bool Visible { get => _visible; set { if (_visible == value) return; _visible = value; Ribbon?.ScheduleRebuild(); } }
    }

    public class RibbonPageCollection : Collection<RibbonPage>
    {
        private readonly RibbonControl _ribbon;
        internal RibbonPageCollection(RibbonControl ribbon) { _ribbon = ribbon; }
        public void AddRange(RibbonPage[] pages) { foreach (var p in pages) Add(p); }
        public RibbonPage this[string name] => this.FirstOrDefault(p => p.Name == name);
        protected override void Inserted(RibbonPage item) { item.Ribbon = _ribbon; _ribbon.ScheduleRebuild(); }
        protected override void Removed(RibbonPage item) { item.Ribbon = null; _ribbon.ScheduleRebuild(); }
    }

    /// <summary>A plain list that reports inserts and removals to its subclass.</summary>
    public abstract class Collection<T> : System.Collections.ObjectModel.Collection<T>
    {
        protected abstract void Inserted(T item);
        protected abstract void Removed(T item);
        protected override void InsertItem(int index, T item) { base.InsertItem(index, item); Inserted(item); }
        protected override void RemoveItem(int index) { var item = this[index]; base.RemoveItem(index); Removed(item); }
        protected override void ClearItems() { var old = this.ToArray(); base.ClearItems(); foreach (var i in old) Removed(i); }
    }

    /// <summary>The quick-access toolbar above the tabs.</summary>
    public class RibbonQuickAccessToolbar
    {
        internal RibbonQuickAccessToolbar(RibbonControl ribbon)
        {
            ItemLinks = new BarItemLinkCollection { ManagerSource = () => ribbon.Manager };
            ItemLinks.Changed += (s, e) => ribbon.ScheduleRebuild();
        }
        public BarItemLinkCollection ItemLinks { get; }
        public bool ShowCustomizeItem { get; set; }
    }

    /// <summary>
    /// Shows key tips: after Alt, the letters of the pages' and links' KeyTip values run the
    /// matching item.
    /// </summary>
    public class RibbonKeyTipManager
    {
        private readonly ToolTip _tips = new ToolTip();
        private string _typed = "";

        public RibbonKeyTipManager(RibbonControl ribbon) { Ribbon = ribbon; }
        public RibbonControl Ribbon { get; }
        public RibbonKeyTipMode KeyTipMode { get; protected set; }
        public bool Show => KeyTipMode != RibbonKeyTipMode.None;

        public virtual void ActivatePanelKeyTips()
        {
            KeyTipMode = RibbonKeyTipMode.ControllingRibbon;
            _typed = "";
            ShowKeyTips();
        }

        public virtual void CancelKeyTip()
        {
            // Escape goes back one level: from item key tips to panel key tips, then off.
            if (KeyTipMode == RibbonKeyTipMode.ItemKeyTips) { KeyTipMode = RibbonKeyTipMode.ControllingRibbon; _typed = ""; ShowKeyTips(); }
            else HideKeyTips();
        }

        public virtual void HideKeyTips()
        {
            KeyTipMode = RibbonKeyTipMode.None;
            _typed = "";
            foreach (var view in Ribbon.LinkViews) _tips.Hide(view.Owner);
            _tips.RemoveAll();
        }

        private void ShowKeyTips()
        {
            foreach (var view in Ribbon.LinkViews)
            {
                var link = (BarItemLink)view.Tag;
                if (!string.IsNullOrEmpty(link.KeyTip) && view.Visible && view.Owner != null && view.Owner.IsHandleCreated)
                    _tips.Show(link.KeyTip, view.Owner, view.Bounds.Left + view.Bounds.Width / 2, view.Bounds.Bottom - 8, 5000);
            }
        }

        /// <summary>Takes a typed letter while key tips show; returns true when it was used.</summary>
        internal bool ProcessChar(char c)
        {
            if (KeyTipMode == RibbonKeyTipMode.None) return false;
            _typed += char.ToUpperInvariant(c);
            var views = Ribbon.LinkViews.Where(v => v.Visible && v.Enabled && ((BarItemLink)v.Tag).KeyTip.ToUpperInvariant().StartsWith(_typed)).ToList();
            if (views.Count == 0) { _typed = ""; return true; }
            KeyTipMode = RibbonKeyTipMode.ItemKeyTips;
            var exact = views.FirstOrDefault(v => ((BarItemLink)v.Tag).KeyTip.ToUpperInvariant() == _typed);
            if (exact != null)
            {
                HideKeyTips();
                if (exact is ToolStripDropDownItem dd && !(exact is ToolStripSplitButton)) dd.ShowDropDown();
                else exact.PerformClick();
            }
            return true;
        }
    }

    /// <summary>
    /// The ribbon: a quick-access toolbar and a tab per visible page, each showing its groups as
    /// ToolStrips. The items belong to the ribbon's manager, so shortcuts and ItemClick work
    /// through it. Any change of pages, groups or links redraws the ribbon on the next idle turn.
    /// </summary>
    public class RibbonControl : Control, ISupportInitialize
    {
        private readonly ToolStrip _toolbarStrip = new ToolStrip { GripStyle = ToolStripGripStyle.Hidden, Dock = DockStyle.Top, RenderMode = ToolStripRenderMode.System };
        private readonly TabControl _tabs = new TabControl { Dock = DockStyle.Fill };
        private readonly List<ToolStripItem> _linkViews = new List<ToolStripItem>();
        private RibbonKeyTipManager _keyTipManager;
        private bool _rebuildPending, _initializing;
        private Form _hookedForm;

        public RibbonControl()
        {
            Manager = new RibbonBarManager(this);
            Pages = new RibbonPageCollection(this);
            Toolbar = new RibbonQuickAccessToolbar(this);
            ExpandCollapseItem = new BarButtonItem { Name = "" };
            Dock = DockStyle.Top;
            Height = 123;
            Controls.Add(_tabs);
            Controls.Add(_toolbarStrip);
        }

        public event ItemClickEventHandler ItemClick { add => Manager.ItemClick += value; remove => Manager.ItemClick -= value; }
        public event EventHandler<RibbonCustomizationMenuEventArgs> ShowCustomizationMenu;

        public RibbonBarManager Manager { get; }
        public BarItems Items => Manager.Items;
        public RepositoryItemCollection RepositoryItems => Manager.RepositoryItems;
        public RibbonPageCollection Pages { get; }
        public RibbonQuickAccessToolbar Toolbar { get; }
        public BarButtonItem ExpandCollapseItem { get; }
        public BarAndDockingController Controller { get => Manager.Controller; set => Manager.Controller = value; }
        public int MaxItemId { get => Manager.MaxItemId; set => Manager.MaxItemId = value; }
        public bool AllowMinimizeRibbon { get; set; } = true;
        public bool AllowTrimPageText { get; set; } = true;
        public string ApplicationButtonText { get; set; }
        public int GalleryAnimationLength { get; set; }
        public int ItemAnimationLength { get; set; }
        public RibbonControlStyle RibbonStyle { get; set; }
        public DefaultBoolean ShowApplicationButton { get; set; }
        public ShowPageHeadersMode ShowPageHeadersMode { get; set; }
        public bool ShowToolbarCustomizeItem { get; set; }
        public RibbonQuickAccessToolbarLocation ToolbarLocation { get; set; }
        public bool TransparentEditors { get; set; }

        internal IEnumerable<ToolStripItem> LinkViews => _linkViews.Where(v => !v.IsDisposed);

        public RibbonKeyTipManager KeyTipManager => _keyTipManager ?? (_keyTipManager = CreateKeyTipManager());
        protected RibbonKeyTipManager ActiveKeyTipManager { get; set; }
        protected virtual RibbonKeyTipManager CreateKeyTipManager() => new RibbonKeyTipManager(this);
        protected virtual void ActivateKeyTips()
        {
            KeyTipManager.ActivatePanelKeyTips();
            ActiveKeyTipManager = KeyTipManager;
        }

        public void BeginInit() => _initializing = true;
        public void EndInit() { _initializing = false; ScheduleRebuild(); }
        public void ForceInitialize() => Rebuild();

        /// <summary>Redraws the ribbon soon; changes made inside one handler are drawn together.</summary>
        internal void ScheduleRebuild()
        {
            if (_initializing || _rebuildPending) return;
            if (!IsHandleCreated) return; // drawn when the handle is made
            _rebuildPending = true;
            BeginInvoke((Action)(() => { _rebuildPending = false; Rebuild(); }));
        }

        protected override void OnHandleCreated(EventArgs e)
        {
            base.OnHandleCreated(e);
            Rebuild();
        }

        protected override void OnParentChanged(EventArgs e)
        {
            base.OnParentChanged(e);
            var form = FindForm();
            if (form == _hookedForm) return;
            if (_hookedForm != null) { _hookedForm.KeyDown -= Form_KeyDown; _hookedForm.KeyPress -= Form_KeyPress; }
            _hookedForm = form;
            if (form != null)
            {
                form.KeyPreview = true;
                form.KeyDown += Form_KeyDown;
                form.KeyPress += Form_KeyPress;
            }
        }

        private void Form_KeyDown(object sender, KeyEventArgs e)
        {
            if (Manager.ProcessShortcut(e.KeyData)) { e.Handled = true; e.SuppressKeyPress = true; return; }
            if (e.KeyCode == Keys.Menu && e.Modifiers == Keys.Alt && ActiveKeyTipManager == null) { ActivateKeyTips(); e.Handled = true; }
            else if (e.KeyCode == Keys.Escape && ActiveKeyTipManager != null)
            {
                ActiveKeyTipManager.CancelKeyTip();
                if (!ActiveKeyTipManager.Show) ActiveKeyTipManager = null;
                e.Handled = true;
            }
        }

        private void Form_KeyPress(object sender, KeyPressEventArgs e)
        {
            if (ActiveKeyTipManager != null && char.IsLetterOrDigit(e.KeyChar))
            {
                e.Handled = ActiveKeyTipManager.ProcessChar(e.KeyChar);
                if (!ActiveKeyTipManager.Show) ActiveKeyTipManager = null;
            }
        }

        /// <summary>Builds the toolbar and tabs from the pages, groups and links as they are now.</summary>
        private void Rebuild()
        {
            var selected = _tabs.SelectedTab?.Tag;
            // Mono's tab control takes the focus when its pages change; a focus elsewhere on the form stays where it was.
            Control focused = ContainsFocus ? null : FindForm();
            while (focused != null && !focused.Focused) focused = focused.Controls.Cast<Control>().FirstOrDefault(c => c.ContainsFocus);
            SuspendLayout();
            _linkViews.RemoveAll(v => v.IsDisposed);
            Dropdowns.Clear(_toolbarStrip.Items);
            foreach (var link in Toolbar.ItemLinks) AddLinkView(_toolbarStrip.Items, link, false);
            _toolbarStrip.Visible = ToolbarLocation != RibbonQuickAccessToolbarLocation.Hidden && _toolbarStrip.Items.Count > 0;

            foreach (TabPage tab in _tabs.TabPages.Cast<TabPage>().ToArray()) { _tabs.TabPages.Remove(tab); DisposePage(tab); }
            foreach (var page in Pages.Where(p => p.Visible))
            {
                var tab = new TabPage(page.Text) { Tag = page, BackColor = SystemColors.Control };
                var flow = new FlowLayoutPanel { Dock = DockStyle.Fill, WrapContents = false, AutoScroll = false };
                foreach (var group in page.Groups.Where(g => g.Visible)) flow.Controls.Add(BuildGroup(group));
                tab.Controls.Add(flow);
                _tabs.TabPages.Add(tab);
                if (page == selected) _tabs.SelectedTab = tab;
            }
            ResumeLayout(true);
            if (focused != null && !focused.Focused) focused.Focus();
        }

        private static void DisposePage(TabPage tab)
        {
            foreach (var strip in Descendants(tab).OfType<ToolStrip>().ToArray()) Dropdowns.Clear(strip.Items);
            tab.Dispose();
        }

        private static IEnumerable<Control> Descendants(Control root)
        {
            foreach (Control c in root.Controls) { yield return c; foreach (var d in Descendants(c)) yield return d; }
        }

        /// <summary>Sizes a group's strip to its tallest item, as large buttons stand taller than the strip's default.</summary>
        internal static void FitStrip(ToolStrip strip)
        {
            // Laid out first: before its first layout an item reports a smaller size than it takes.
            strip.PerformLayout();
            int height = strip.Items.Cast<ToolStripItem>().Select(i => i.GetPreferredSize(Size.Empty).Height).DefaultIfEmpty(22).Max() + strip.Padding.Vertical + 2;
            int width = strip.Items.Cast<ToolStripItem>().Sum(i => i.GetPreferredSize(Size.Empty).Width + i.Margin.Horizontal) + strip.Padding.Horizontal + 4;
            strip.AutoSize = false;
            strip.Size = new Size(width, height);
        }

        private int GroupHeight => Math.Max(40, Height - (_toolbarStrip.Visible ? _toolbarStrip.Height : 0) - 30);

        private Control BuildGroup(RibbonPageGroup group)
        {
            var strip = new GroupStrip
            {
                GripStyle = ToolStripGripStyle.Hidden, Dock = DockStyle.None, AutoSize = true, Location = new Point(2, 2),
                RenderMode = ToolStripRenderMode.System, CanOverflow = false, BackColor = SystemColors.Control,
                LayoutStyle = ToolStripLayoutStyle.HorizontalStackWithOverflow, Tag = group,
            };
            foreach (var link in group.ItemLinks)
            {
                if (link.BeginGroup && strip.Items.Count > 0) strip.Items.Add(new ToolStripSeparator());
                AddLinkView(strip.Items, link, false);
            }
            FitStrip(strip);
            var caption = new Label { Text = group.Text, Dock = DockStyle.Bottom, Height = 16, TextAlign = ContentAlignment.MiddleCenter, ForeColor = SystemColors.GrayText };
            int captionWidth = TextRenderer.MeasureText(group.Text, caption.Font).Width;
            var panel = new Panel { Size = new Size(Math.Max(strip.Width, captionWidth) + 8, GroupHeight), Margin = new Padding(0, 0, 2, 0), Tag = group };
            strip.SizeChanged += (s, e) => panel.Width = Math.Max(strip.Width, captionWidth) + 8;
            panel.Controls.Add(strip);
            panel.Controls.Add(caption);
            // A line between groups.
            panel.Paint += (s, e) => e.Graphics.DrawLine(SystemPens.ControlDark, panel.Width - 1, 4, panel.Width - 1, panel.Height - 4);
            return panel;
        }

        /// <summary>
        /// A group's strip. Escape on one of its menus leaves it in keyboard mode, and Mono then
        /// keeps it as the message loop's keyboard capture, which a disposed strip must not be: it
        /// leaves that mode, as a second Escape does, before it is disposed.
        /// </summary>
        private sealed class GroupStrip : ToolStrip
        {
            protected override void Dispose(bool disposing)
            {
                if (disposing) ProcessDialogKey(Keys.Escape);
                base.Dispose(disposing);
            }
        }

        private void AddLinkView(ToolStripItemCollection items, BarItemLink link, bool inMenu)
        {
            if (link.Item is BarButtonGroup group)
            {
                foreach (var inner in group.ItemLinks) AddLinkView(items, inner, inMenu);
                return;
            }
            var view = link.Item.CreateView(link, inMenu);
            _linkViews.Add(view);
            items.Add(view);
        }

        protected override void Dispose(bool disposing)
        {
            if (disposing && _hookedForm != null) { _hookedForm.KeyDown -= Form_KeyDown; _hookedForm.KeyPress -= Form_KeyPress; }
            base.Dispose(disposing);
        }

        private static class Dropdowns
        {
            public static void Clear(ToolStripItemCollection items) => BarDropDowns.Clear(items);
        }
    }

    public class GalleryItemEventArgs : EventArgs
    {
        public GalleryItemEventArgs(GalleryItem item, BaseGallery gallery) { Item = item; Gallery = gallery; }
        public GalleryItem Item { get; }
        public BaseGallery Gallery { get; }
    }

    public class GalleryItemClickEventArgs : GalleryItemEventArgs
    {
        public GalleryItemClickEventArgs(GalleryItem item, BaseGallery gallery) : base(item, gallery) { }
    }

    public delegate void GalleryItemEventHandler(object sender, GalleryItemEventArgs e);
    public delegate void GalleryItemClickEventHandler(object sender, GalleryItemClickEventArgs e);

    /// <summary>One pickable entry of a gallery.</summary>
    public class GalleryItem
    {
        private bool _checked;
        public GalleryItem() { }
        public GalleryItem(Image image, string caption, string description) { Image = image; Caption = caption; Description = description; }
        public string Caption { get; set; } = "";
        public string Description { get; set; } = "";
        public string Hint { get; set; } = "";
        public Image Image { get; set; }
        public object Tag { get; set; }
        public bool Visible { get; set; } = true;
        public bool Enabled { get; set; } = true;
        public GalleryItemGroup Group { get; internal set; }
        public BaseGallery Gallery => Group?.Gallery;

        public bool Checked
        {
            get => _checked;
            set
            {
                if (_checked == value) return;
                _checked = value;
                Gallery?.OnItemCheckedChanged(this);
            }
        }
    }

    public class GalleryItemCollection : Collection<GalleryItem>
    {
        private readonly GalleryItemGroup _group;
        internal GalleryItemCollection(GalleryItemGroup group) { _group = group; }
        public void AddRange(GalleryItem[] items) { foreach (var i in items) Add(i); }
        protected override void Inserted(GalleryItem item) => item.Group = _group;
        protected override void Removed(GalleryItem item) => item.Group = null;
    }

    public class GalleryItemGroup
    {
        public GalleryItemGroup() { Items = new GalleryItemCollection(this); }
        public string Caption { get; set; } = "";
        public bool Visible { get; set; } = true;
        public GalleryItemCollection Items { get; }
        public BaseGallery Gallery { get; internal set; }
    }

    public class GalleryItemGroupCollection : Collection<GalleryItemGroup>
    {
        private readonly BaseGallery _gallery;
        internal GalleryItemGroupCollection(BaseGallery gallery) { _gallery = gallery; }
        public void AddRange(GalleryItemGroup[] groups) { foreach (var g in groups) Add(g); }
        protected override void Inserted(GalleryItemGroup item) => item.Gallery = _gallery;
        protected override void Removed(GalleryItemGroup item) => item.Gallery = null;
    }

    public class GalleryAppearances
    {
        public StateAppearances ItemCaptionAppearance { get; } = new StateAppearances();
    }

    /// <summary>Groups of items; checking follows ItemCheckMode.</summary>
    public class BaseGallery
    {
        internal event GalleryItemEventHandler ItemCheckedChanged;
        public BaseGallery() { Groups = new GalleryItemGroupCollection(this); }
        public GalleryItemGroupCollection Groups { get; }
        public GalleryAppearances Appearance { get; } = new GalleryAppearances();
        public Gallery.ItemCheckMode ItemCheckMode { get; set; }
        public Gallery.CheckDrawMode CheckDrawMode { get; set; }
        public Gallery.ShowScrollBar ShowScrollBar { get; set; }
        public Locations ItemImageLocation { get; set; }
        public bool AllowFilter { get; set; }
        public int ColumnCount { get; set; } = 1;
        public int RowCount { get; set; }
        public bool DrawImageBackground { get; set; }
        public Size ImageSize { get; set; } = new Size(32, 32);
        public bool ShowGroupCaption { get; set; }
        public bool ShowItemText { get; set; }

        internal IEnumerable<GalleryItem> AllItems => Groups.SelectMany(g => g.Items);

        internal void OnItemCheckedChanged(GalleryItem item)
        {
            if (item.Checked && (ItemCheckMode == Gallery.ItemCheckMode.SingleRadio || ItemCheckMode == Gallery.ItemCheckMode.SingleCheck))
                foreach (var other in AllItems.Where(i => i != item && i.Checked).ToArray()) other.Checked = false;
            ItemCheckedChanged?.Invoke(this, new GalleryItemEventArgs(item, this));
        }

        /// <summary>A click checks the item (radio mode) or toggles it (check modes).</summary>
        internal void OnItemClick(GalleryItem item)
        {
            switch (ItemCheckMode)
            {
                case Gallery.ItemCheckMode.SingleRadio: item.Checked = true; break;
                case Gallery.ItemCheckMode.None: break;
                default: item.Checked = !item.Checked; break;
            }
        }
    }

    public class InDropDownGallery : BaseGallery { }

    /// <summary>A drop-down that shows a gallery's items as menu entries.</summary>
    public class GalleryDropDown : PopupMenu, IBarDropDown
    {
        public GalleryDropDown() { Gallery.ItemCheckedChanged += (s, e) => GalleryItemCheckedChanged?.Invoke(this, e); }
        public GalleryDropDown(IContainer container) : this() { container?.Add(this); }

        public event GalleryItemEventHandler GalleryItemCheckedChanged;
        public event GalleryItemClickEventHandler GalleryItemClick;

        public InDropDownGallery Gallery { get; } = new InDropDownGallery();

        void IBarDropDown.Fill(ToolStripItemCollection items)
        {
            foreach (var group in Gallery.Groups.Where(g => g.Visible))
            {
                if (Gallery.ShowGroupCaption && group.Caption.Length > 0) items.Add(new ToolStripLabel(group.Caption));
                foreach (var item in group.Items.Where(i => i.Visible))
                {
                    var gi = item;
                    var mi = new ToolStripMenuItem(Gallery.ShowItemText ? gi.Caption : "", gi.Image)
                    {
                        Checked = gi.Checked,
                        Enabled = gi.Enabled,
                        ToolTipText = string.IsNullOrEmpty(gi.Hint) ? gi.Description : gi.Hint,
                        ImageScaling = ToolStripItemImageScaling.None,
                    };
                    mi.Click += (s, e) =>
                    {
                        Gallery.OnItemClick(gi);
                        GalleryItemClick?.Invoke(this, new GalleryItemClickEventArgs(gi, Gallery));
                    };
                    items.Add(mi);
                }
            }
            BarDropDowns.FillLinks(items, ItemLinks);
        }
    }
}

namespace DevExpress.XtraBars.Ribbon.Gallery
{
    public enum ItemCheckMode { None, SingleCheck, SingleRadio, Multiple, SingleCheckInGroup, SingleRadioInGroup }
    public enum CheckDrawMode { Default, OnlyImage, ImageAndText }
    public enum ShowScrollBar { Auto, Show, Hide }
}
