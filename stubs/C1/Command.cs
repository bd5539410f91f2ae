// Stand-in for ComponentOne's C1Command docking controls, written for this project: a dock panel, a
// docking tab control and its pages (with caption bar, hideable tabs and a close request), built on
// Panel, TabControl and TabPage. Only the members the project's files call are here.
using System;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;

namespace C1.Win.C1Command
{
    public enum VisualStyle { Custom }
    public enum ButtonLayoutEnum { }
    public enum TabStyleEnum { }

    public class TabPageCancelEventArgs : CancelEventArgs
    {
        internal TabPageCancelEventArgs(C1DockingTabPage page) { TabPage = page; }
        public C1DockingTabPage TabPage { get; }
    }

    /// <summary>Holds the command components of a form.</summary>
    public class C1CommandHolder : Component, ISupportInitialize
    {
        public Form Owner { get; set; }
        public void BeginInit() { }
        public void EndInit() { }
    }

    /// <summary>A panel docked to a side of the form that holds docking tabs.</summary>
    public class C1CommandDock : Panel, ISupportInitialize
    {
        public bool AutoDockBottom { get; set; } = true;
        public bool AutoDockLeft { get; set; } = true;
        public bool AutoDockRight { get; set; } = true;
        public bool AutoDockTop { get; set; } = true;
        public int Id { get; set; }
        public bool AllowFloat { get; set; } = true;
        public void BeginInit() => SuspendLayout();
        public void EndInit() => ResumeLayout(false);
    }

    /// <summary>A tab control whose pages can be hidden (TabVisible) and closed from their caption bar.</summary>
    public class C1DockingTab : TabControl, ISupportInitialize
    {
        public BorderStyle BorderStyle { get; set; }
        public int Indent { get; set; }
        public bool ShowSingleTab { get; set; } = true;
        public int SplitterWidth { get; set; }
        public int TabsSpacing { get; set; }
        public VisualStyle VisualStyle { get; set; }
        public VisualStyle VisualStyleBase { get; set; }
        public bool AcceptsCtrlTab { get; set; } = true;
        public bool CanAutoHide { get; set; }
        public bool CanCloseTabs { get; set; }
        public bool CanMoveTabs { get; set; }
        private bool _showCaption;
        /// <summary>Shows the caption bar of pages whose CaptionVisible is set.</summary>
        public bool ShowCaption { get => _showCaption; set { _showCaption = value; foreach (TabPage p in TabPages) p.Invalidate(); } }
        public ButtonLayoutEnum TabLayout { get; set; }
        public TabStyleEnum TabStyle { get; set; }
        /// <summary>Whether the tab is collapsed to its edge; kept as state here.</summary>
        public bool AutoHiding { get; set; }

        public event EventHandler<TabPageCancelEventArgs> TabPageClosing;

        /// <summary>Brings the page to the front.</summary>
        public void SlideShowPage(C1DockingTabPage page)
        {
            if (TabPages.Contains(page)) SelectedTab = page;
        }

        /// <summary>Asks the handlers of TabPageClosing; the page is removed unless one cancels.</summary>
        internal void ClosePage(C1DockingTabPage page)
        {
            var e = new TabPageCancelEventArgs(page);
            TabPageClosing?.Invoke(this, e);
            if (!e.Cancel && TabPages.Contains(page)) TabPages.Remove(page);
        }

        public void BeginInit() => SuspendLayout();
        public void EndInit() => ResumeLayout(false);
    }

    public class C1DockingTabPage : TabPage
    {
        private const int CaptionHeight = 22;
        private C1DockingTab _owner;
        private string _captionText;
        private bool _captionVisible, _tabVisible = true;

        public C1DockingTabPage() { SetStyle(ControlStyles.ResizeRedraw, true); }

        /// <summary>The caption bar text; the page's Text when none is set.</summary>
        public string CaptionText { get => string.IsNullOrEmpty(_captionText) ? Text : _captionText; set { _captionText = value; Invalidate(); } }
        public bool CaptionVisible { get => _captionVisible; set { _captionVisible = value; PerformLayout(); Invalidate(); } }
        public Color TabBackColorSelected { get; set; }

        public event EventHandler TabVisibleChanged;

        /// <summary>False takes the tab out of its docking tab; True puts it back.</summary>
        public bool TabVisible
        {
            get => _tabVisible;
            set
            {
                if (_tabVisible == value) return;
                _tabVisible = value;
                if (!value)
                {
                    if (Parent is C1DockingTab owner)
                    {
                        _owner = owner;
                        // Mono's TabControl reads its selected page while the focus leaves a removed selected page,
                        // so a neighbour (or none) is selected first.
                        int at = owner.TabPages.IndexOf(this);
                        if (owner.SelectedIndex == at) owner.SelectedIndex = owner.TabCount == 1 ? -1 : at == 0 ? 1 : at - 1;
                        owner.TabPages.Remove(this);
                    }
                }
                else if (Parent == null && _owner != null) _owner.TabPages.Add(this);
                TabVisibleChanged?.Invoke(this, EventArgs.Empty);
            }
        }

        private C1DockingTab Owner => Parent as C1DockingTab;
        private bool ShowsCaption => _captionVisible && Owner != null && Owner.ShowCaption;
        private Rectangle CloseBox => new Rectangle(ClientSize.Width - CaptionHeight + 3, 3, CaptionHeight - 6, CaptionHeight - 6);

        public override Rectangle DisplayRectangle
        {
            get
            {
                Rectangle r = base.DisplayRectangle;
                if (!ShowsCaption) return r;
                return new Rectangle(r.X, r.Y + CaptionHeight, r.Width, Math.Max(0, r.Height - CaptionHeight));
            }
        }

        protected override void OnParentChanged(EventArgs e) { base.OnParentChanged(e); PerformLayout(); }

        protected override void OnPaint(PaintEventArgs e)
        {
            base.OnPaint(e);
            if (!ShowsCaption) return;
            var bar = new Rectangle(0, 0, ClientSize.Width, CaptionHeight);
            e.Graphics.FillRectangle(SystemBrushes.InactiveCaption, bar);
            TextRenderer.DrawText(e.Graphics, CaptionText, Font, Rectangle.FromLTRB(4, 0, bar.Right - CaptionHeight, bar.Bottom),
                SystemColors.InactiveCaptionText, TextFormatFlags.VerticalCenter | TextFormatFlags.EndEllipsis);
            if (Owner.CanCloseTabs)
            {
                Rectangle box = CloseBox;
                e.Graphics.DrawLine(SystemPens.InactiveCaptionText, box.Left + 3, box.Top + 3, box.Right - 3, box.Bottom - 3);
                e.Graphics.DrawLine(SystemPens.InactiveCaptionText, box.Left + 3, box.Bottom - 3, box.Right - 3, box.Top + 3);
            }
        }

        protected override void OnMouseClick(MouseEventArgs e)
        {
            base.OnMouseClick(e);
            if (ShowsCaption && Owner.CanCloseTabs && e.Button == MouseButtons.Left && CloseBox.Contains(e.Location))
                Owner.ClosePage(this);
        }
    }
}
