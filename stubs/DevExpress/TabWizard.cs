// Stand-in for DevExpress.XtraTab and DevExpress.XtraWizard (see the README): tab pages that
// switch, and a wizard whose Back, Next, Finish and Cancel buttons move between its pages and
// raise PrevClick, PageCommit and CancelClick; written from the callers.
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
        public AppearanceObject PageClient { get; } = new AppearanceObject();
    }

    public class XtraTabPage : TabPage
    {
        public XtraTabPage() { UseVisualStyleBackColor = true; Appearance.PageClient.Changed += (s, e) => Appearance.PageClient.ApplyTo(this); }
        public XtraTabPage(string text) : this() { Text = text; }
        public PageAppearance Appearance { get; } = new PageAppearance();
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

    /// <summary>A tab control whose pages switch when their header (or SelectedTabPage) is picked.</summary>
    public class XtraTabControl : TabControl, ISupportInitialize
    {
        public void BeginInit() => SuspendLayout();
        public void EndInit() => ResumeLayout();
        private DefaultBoolean _showTabHeader = DefaultBoolean.Default;
        private Size _itemSize;

        public XtraTabControl() { TabPages = new XtraTabPageCollection(this); }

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

        private XtraTabPage _pending;

        /// <summary>A page picked before it is added (as designers do) is shown once it is added.</summary>
        public XtraTabPage SelectedTabPage
        {
            get => (XtraTabPage)SelectedTab;
            set { if (value != null && !base.TabPages.Contains(value)) _pending = value; else SelectedTab = value; }
        }

        protected override void OnControlAdded(ControlEventArgs e)
        {
            base.OnControlAdded(e);
            if (e.Control == _pending) { _pending = null; SelectedTab = (TabPage)e.Control; }
        }
        public int SelectedTabPageIndex { get => SelectedIndex; set => SelectedIndex = value; }

    }
}

namespace DevExpress.XtraWizard
{
    public class WizardCommandButtonClickEventArgs : EventArgs
    {
        public WizardCommandButtonClickEventArgs(BaseWizardPage page) { Page = page; }
        public BaseWizardPage Page { get; }
        public bool Handled { get; set; }
    }

    public delegate void WizardCommandButtonClickEventHandler(object sender, WizardCommandButtonClickEventArgs e);

    /// <summary>A page of a wizard; PageCommit is raised when the user leaves it with Next.</summary>
    public class BaseWizardPage : Panel
    {
        private bool _allowBack = true, _allowNext = true, _allowCancel = true;
        public event EventHandler PageCommit;

        public WizardControl Owner => Parent as WizardControl;
        public bool AllowBack { get => _allowBack; set { _allowBack = value; Owner?.UpdateButtons(); } }
        public bool AllowNext { get => _allowNext; set { _allowNext = value; Owner?.UpdateButtons(); } }
        public bool AllowCancel { get => _allowCancel; set { _allowCancel = value; Owner?.UpdateButtons(); } }
        public override string Text { get => base.Text; set { base.Text = value; Owner?.UpdateButtons(); } }

        internal void RaisePageCommit() => PageCommit?.Invoke(this, EventArgs.Empty);
    }

    public class WizardPage : BaseWizardPage
    {
        private string _description = "";
        public string DescriptionText { get => _description; set { _description = value ?? ""; Owner?.UpdateButtons(); } }
    }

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
    public class WizardControl : Control, ISupportInitialize
    {
        public void BeginInit() => SuspendLayout();
        public void EndInit() => ResumeLayout();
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

        public event WizardCommandButtonClickEventHandler PrevClick;
        public event CancelEventHandler CancelClick;

        public WizardPageCollection Pages { get; }
        public bool AllowTransitionAnimation { get; set; }
        public UserLookAndFeel LookAndFeel { get; } = new UserLookAndFeel();
        private int SelectedPageIndex => Pages.IndexOf(_selected);

        public BaseWizardPage SelectedPage
        {
            get => _selected ?? Pages.FirstOrDefault();
            set => ChangePage(value);
        }

        internal void Adopt(BaseWizardPage page)
        {
            if (page.Parent != this) base.Controls.Add(page);
            page.Dock = DockStyle.Fill;
            page.Visible = false;
            page.BringToFront();
            if (_selected == null) ChangePage(page);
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

        private void ChangePage(BaseWizardPage page)
        {
            if (page == null || page == _selected || !Pages.Contains(page)) return;
            _selected = page;
            foreach (var p in Pages) p.Visible = p == page;
            page.BringToFront();
            UpdateButtons();
        }

        /// <summary>Shows the page after the current one, as when Next is done.</summary>
        public void SetNextPage()
        {
            int i = SelectedPageIndex;
            if (i >= 0 && i + 1 < Pages.Count) ChangePage(Pages[i + 1]);
        }

        private void SetPreviousPage()
        {
            int i = SelectedPageIndex;
            if (i > 0) ChangePage(Pages[i - 1]);
        }

        private bool IsLast => SelectedPageIndex == Pages.Count - 1;

        private void GoNext()
        {
            var page = SelectedPage;
            if (page == null) return;
            if (IsLast) { DoFinish(); return; }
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
            _next.Text = IsLast ? "Finish" : "Next >";
            _next.Enabled = IsLast || page.AllowNext;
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
