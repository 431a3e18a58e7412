// Stand-in for DevExpress.XtraTab and DevExpress.XtraWizard (see the README): tab pages that
// switch, and a wizard whose Back, Next, Finish and Cancel buttons move between its pages and
// raise PrevClick, NextClick, PageCommit, FinishClick and CancelClick; written from the callers.
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing;
using System.Linq;
using System.Windows.Forms;
using DevExpress.LookAndFeel;
using DevExpress.Utils;

namespace DevExpress.XtraTab
{
    public class PageAppearance
    {
        public AppearanceObject Header { get; } = new AppearanceObject();
        public AppearanceObject HeaderActive { get; } = new AppearanceObject();
        public AppearanceObject PageClient { get; } = new AppearanceObject();
    }

    public class XtraTabPage : TabPage
    {
        public XtraTabPage() { UseVisualStyleBackColor = true; Appearance.PageClient.Changed += (s, e) => Appearance.PageClient.ApplyTo(this); }
        public XtraTabPage(string text) : this() { Text = text; }
        public PageAppearance Appearance { get; } = new PageAppearance();
        public bool PageVisible { get; set; } = true;
        public bool PageEnabled { get => Enabled; set => Enabled = value; }
        public Image Image { get; set; }
        public string Tooltip { get => ToolTipText; set => ToolTipText = value; }
    }

    public class XtraTabPageCollection : IEnumerable<XtraTabPage>
    {
        private readonly XtraTabControl _owner;
        internal XtraTabPageCollection(XtraTabControl owner) { _owner = owner; }
        public int Count => _owner.BaseTabPages.Count;
        public XtraTabPage this[int index] => (XtraTabPage)_owner.BaseTabPages[index];
        public void Add(XtraTabPage page) => _owner.BaseTabPages.Add(page);
        public XtraTabPage Add(string text) { var p = new XtraTabPage(text); Add(p); return p; }
        public void AddRange(XtraTabPage[] pages) { foreach (var p in pages) Add(p); }
        public void Remove(XtraTabPage page) => _owner.BaseTabPages.Remove(page);
        public int IndexOf(XtraTabPage page) => _owner.BaseTabPages.IndexOf(page);
        public bool Contains(XtraTabPage page) => _owner.BaseTabPages.Contains(page);
        public IEnumerator<XtraTabPage> GetEnumerator() => _owner.BaseTabPages.Cast<XtraTabPage>().GetEnumerator();
        System.Collections.IEnumerator System.Collections.IEnumerable.GetEnumerator() => GetEnumerator();
    }

    public class TabPageChangedEventArgs : EventArgs
    {
        public TabPageChangedEventArgs(XtraTabPage prevPage, XtraTabPage page) { PrevPage = prevPage; Page = page; }
        public XtraTabPage PrevPage { get; }
        public XtraTabPage Page { get; }
    }

    public delegate void TabPageChangedEventHandler(object sender, TabPageChangedEventArgs e);

    /// <summary>A tab control whose pages switch when their header (or SelectedTabPage) is picked.</summary>
    public class XtraTabControl : TabControl
    {
        private XtraTabPage _last;
        private DefaultBoolean _showTabHeader = DefaultBoolean.Default;
        private Size _itemSize;

        public XtraTabControl() { TabPages = new XtraTabPageCollection(this); }

        public event TabPageChangedEventHandler SelectedPageChanged;

        internal TabPageCollection BaseTabPages => base.TabPages;
        public new XtraTabPageCollection TabPages { get; }
        public UserLookAndFeel LookAndFeel { get; } = new UserLookAndFeel();
        public DefaultBoolean HeaderAutoFill { get; set; }
        public new AppearanceObject Appearance { get; } = new AppearanceObject();

        /// <summary>Hiding the header leaves only the page, switched by code.</summary>
        public DefaultBoolean ShowTabHeader
        {
            get => _showTabHeader;
            set
            {
                _showTabHeader = value;
                if (value == DefaultBoolean.False) { _itemSize = ItemSize; Appearance3D(); }
                else if (SizeMode == TabSizeMode.Fixed && ItemSize.Height <= 1) { ItemSize = _itemSize.IsEmpty ? new Size(58, 18) : _itemSize; SizeMode = TabSizeMode.Normal; }
            }
        }

        private void Appearance3D()
        {
            SizeMode = TabSizeMode.Fixed;
            ItemSize = new Size(0, 1);
            base.Appearance = TabAppearance.FlatButtons;
        }

        public XtraTabPage SelectedTabPage { get => (XtraTabPage)SelectedTab; set => SelectedTab = value; }
        public int SelectedTabPageIndex { get => SelectedIndex; set => SelectedIndex = value; }

        protected override void OnSelectedIndexChanged(EventArgs e)
        {
            base.OnSelectedIndexChanged(e);
            var now = SelectedTabPage;
            SelectedPageChanged?.Invoke(this, new TabPageChangedEventArgs(_last, now));
            _last = now;
        }
    }
}

namespace DevExpress.XtraWizard
{
    public enum WizardStyle { Wizard97, WizardAero }

    public class WizardCommandButtonClickEventArgs : EventArgs
    {
        public WizardCommandButtonClickEventArgs(BaseWizardPage page) { Page = page; }
        public BaseWizardPage Page { get; }
        public bool Handled { get; set; }
    }

    public delegate void WizardCommandButtonClickEventHandler(object sender, WizardCommandButtonClickEventArgs e);

    public class WizardPageChangingEventArgs : CancelEventArgs
    {
        public WizardPageChangingEventArgs(BaseWizardPage prevPage, BaseWizardPage page, Direction direction) { PrevPage = prevPage; Page = page; Direction = direction; }
        public BaseWizardPage PrevPage { get; }
        public BaseWizardPage Page { get; set; }
        public Direction Direction { get; }
    }

    public enum Direction { Forward, Backward }

    public delegate void WizardPageChangingEventHandler(object sender, WizardPageChangingEventArgs e);

    public class WizardPageChangedEventArgs : EventArgs
    {
        public WizardPageChangedEventArgs(BaseWizardPage prevPage, BaseWizardPage page, Direction direction) { PrevPage = prevPage; Page = page; Direction = direction; }
        public BaseWizardPage PrevPage { get; }
        public BaseWizardPage Page { get; }
        public Direction Direction { get; }
    }

    public delegate void WizardPageChangedEventHandler(object sender, WizardPageChangedEventArgs e);

    /// <summary>A page of a wizard; PageCommit is raised when the user leaves it with Next.</summary>
    public class BaseWizardPage : Panel
    {
        private bool _allowBack = true, _allowNext = true, _allowCancel = true, _allowFinish = true;
        public event EventHandler PageCommit;
        public event EventHandler PageInit;
        public event CancelEventHandler PageValidating;

        public WizardControl Owner => Parent as WizardControl;
        public bool AllowBack { get => _allowBack; set { _allowBack = value; Owner?.UpdateButtons(); } }
        public bool AllowNext { get => _allowNext; set { _allowNext = value; Owner?.UpdateButtons(); } }
        public bool AllowCancel { get => _allowCancel; set { _allowCancel = value; Owner?.UpdateButtons(); } }
        public bool AllowFinish { get => _allowFinish; set { _allowFinish = value; Owner?.UpdateButtons(); } }
        public override string Text { get => base.Text; set { base.Text = value; Owner?.UpdateButtons(); } }

        internal void RaisePageCommit() => PageCommit?.Invoke(this, EventArgs.Empty);
        internal void RaisePageInit() => PageInit?.Invoke(this, EventArgs.Empty);
        internal bool RaisePageValidating() { var e = new CancelEventArgs(); PageValidating?.Invoke(this, e); return !e.Cancel; }
    }

    public class WizardPage : BaseWizardPage
    {
        private string _description = "";
        public string DescriptionText { get => _description; set { _description = value ?? ""; Owner?.UpdateButtons(); } }
    }

    public class WelcomeWizardPage : BaseWizardPage { public string IntroductionText { get; set; } = ""; }
    public class CompletionWizardPage : BaseWizardPage { public string FinishText { get; set; } = ""; }

    public class WizardPageCollection : List<BaseWizardPage>
    {
        private readonly WizardControl _owner;
        internal WizardPageCollection(WizardControl owner) { _owner = owner; }
        public new void Add(BaseWizardPage page) { base.Add(page); _owner.Adopt(page); }
        public new void AddRange(IEnumerable<BaseWizardPage> pages) { foreach (var p in pages) Add(p); }
    }

    /// <summary>
    /// Pages in order with a title bar and Back, Next/Finish and Cancel buttons. Next raises
    /// NextClick and the page's PageCommit, then shows the next page; the last page finishes.
    /// </summary>
    public class WizardControl : Control
    {
        private readonly Panel _header = new Panel { Dock = DockStyle.Top, Height = 56, BackColor = SystemColors.Window };
        private readonly Label _title = new Label { Location = new Point(12, 8), AutoSize = true, Font = new Font(Control.DefaultFont, FontStyle.Bold) };
        private readonly Label _description = new Label { Location = new Point(24, 30), AutoSize = true };
        private readonly Panel _buttons = new Panel { Dock = DockStyle.Bottom, Height = 44 };
        private readonly Button _back = new Button { Text = "< Back", Size = new Size(75, 24) };
        private readonly Button _next = new Button { Text = "Next >", Size = new Size(75, 24) };
        private readonly Button _cancel = new Button { Text = "Cancel", Size = new Size(75, 24) };
        private BaseWizardPage _selected;

        public WizardControl()
        {
            Pages = new WizardPageCollection(this);
            _header.Controls.Add(_title);
            _header.Controls.Add(_description);
            _buttons.Controls.AddRange(new Control[] { _back, _next, _cancel });
            _buttons.Resize += (s, e) => LayoutButtons();
            base.Controls.Add(_header);
            base.Controls.Add(_buttons);
            _back.Click += (s, e) => GoBack();
            _next.Click += (s, e) => GoNext();
            _cancel.Click += (s, e) => DoCancel();
            Size = new Size(500, 400);
        }

        public event WizardCommandButtonClickEventHandler NextClick;
        public event WizardCommandButtonClickEventHandler PrevClick;
        public event CancelEventHandler FinishClick;
        public event CancelEventHandler CancelClick;
        public event WizardPageChangingEventHandler SelectedPageChanging;
        public event WizardPageChangedEventHandler SelectedPageChanged;

        public WizardPageCollection Pages { get; }
        public bool AllowTransitionAnimation { get; set; }
        public WizardStyle WizardStyle { get; set; }
        public UserLookAndFeel LookAndFeel { get; } = new UserLookAndFeel();
        public string NextText { get => _next.Text; set { _next.Text = value; UpdateButtons(); } }
        public string PreviousText { get => _back.Text; set => _back.Text = value; }
        public string CancelText { get => _cancel.Text; set => _cancel.Text = value; }
        public string FinishText { get; set; } = "Finish";
        public int SelectedPageIndex => Pages.IndexOf(_selected);

        public BaseWizardPage SelectedPage
        {
            get => _selected ?? Pages.FirstOrDefault();
            set => ChangePage(value, Pages.IndexOf(value) >= SelectedPageIndex ? Direction.Forward : Direction.Backward);
        }

        internal void Adopt(BaseWizardPage page)
        {
            if (page.Parent != this) base.Controls.Add(page);
            page.Dock = DockStyle.Fill;
            page.Visible = false;
            page.BringToFront();
            if (_selected == null) ChangePage(page, Direction.Forward);
            UpdateButtons();
        }

        protected override void OnControlAdded(ControlEventArgs e)
        {
            base.OnControlAdded(e);
            if (e.Control is BaseWizardPage page)
            {
                page.Dock = DockStyle.Fill;
                page.Visible = page == _selected;
                page.BringToFront();
            }
        }

        private void ChangePage(BaseWizardPage page, Direction direction)
        {
            if (page == null || page == _selected) return;
            var prev = _selected;
            var changing = new WizardPageChangingEventArgs(prev, page, direction);
            SelectedPageChanging?.Invoke(this, changing);
            if (changing.Cancel || changing.Page == null) return;
            page = changing.Page;
            if (!Pages.Contains(page)) return;
            _selected = page;
            foreach (var p in Pages) p.Visible = p == page;
            page.BringToFront();
            page.RaisePageInit();
            UpdateButtons();
            SelectedPageChanged?.Invoke(this, new WizardPageChangedEventArgs(prev, page, direction));
        }

        /// <summary>Shows the page after the current one, as when Next is done.</summary>
        public void SetNextPage()
        {
            int i = SelectedPageIndex;
            if (i >= 0 && i + 1 < Pages.Count) ChangePage(Pages[i + 1], Direction.Forward);
        }

        public void SetPreviousPage()
        {
            int i = SelectedPageIndex;
            if (i > 0) ChangePage(Pages[i - 1], Direction.Backward);
        }

        private bool IsLast => SelectedPageIndex == Pages.Count - 1;

        private void GoNext()
        {
            var page = SelectedPage;
            if (page == null) return;
            if (IsLast) { DoFinish(); return; }
            if (!page.RaisePageValidating()) return;
            var e = new WizardCommandButtonClickEventArgs(page);
            NextClick?.Invoke(this, e);
            if (e.Handled) return;
            page.RaisePageCommit();
            // A commit handler may already have moved on.
            if (SelectedPage == page) SetNextPage();
        }

        private void GoBack()
        {
            var page = SelectedPage;
            if (page == null) return;
            var e = new WizardCommandButtonClickEventArgs(page);
            PrevClick?.Invoke(this, e);
            if (e.Handled) return;
            SetPreviousPage();
        }

        private void DoFinish()
        {
            var e = new CancelEventArgs();
            FinishClick?.Invoke(this, e);
            if (e.Cancel) return;
            var form = FindForm();
            if (form != null) { form.DialogResult = DialogResult.OK; if (!form.Modal) form.Close(); }
        }

        private void DoCancel()
        {
            var e = new CancelEventArgs();
            CancelClick?.Invoke(this, e);
            if (e.Cancel || CancelClick != null) return;
            var form = FindForm();
            if (form != null) { form.DialogResult = DialogResult.Cancel; if (!form.Modal) form.Close(); }
        }

        internal void UpdateButtons()
        {
            var page = SelectedPage;
            if (page == null) return;
            _title.Text = page.Text;
            _description.Text = (page as WizardPage)?.DescriptionText ?? "";
            _back.Enabled = page.AllowBack && SelectedPageIndex > 0;
            _next.Text = IsLast ? FinishText : "Next >";
            _next.Enabled = IsLast ? page.AllowFinish : page.AllowNext;
            _cancel.Enabled = page.AllowCancel;
        }

        private void LayoutButtons()
        {
            int y = (_buttons.Height - _cancel.Height) / 2;
            _cancel.Location = new Point(_buttons.Width - _cancel.Width - 12, y);
            _next.Location = new Point(_cancel.Left - _next.Width - 12, y);
            _back.Location = new Point(_next.Left - _back.Width - 2, y);
        }
    }
}
