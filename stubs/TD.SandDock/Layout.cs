// Stand-in for the TD.SandDock docking library (layout): split and control layout systems,
// the dock containers that place, paint (through the manager's renderer) and resize them, the
// document area and the floating window.
using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.ComponentModel;
using System.Drawing;
using System.Linq;
using System.Windows.Forms;
using TD.SandDock.Rendering;

namespace TD.SandDock
{
    public abstract class LayoutSystemBase
    {
        internal SplitLayoutSystem Parent;
        internal Rectangle Bounds;
        internal SizeF WorkingSize { get; set; } = new SizeF(250, 400);
        internal virtual DockContainer Container => Parent?.Container;
        /// <summary>True when the system has open controls to show (collapsed ones go to the auto-hide bar).</summary>
        internal abstract bool Showing { get; }
    }

    public class SplitLayoutSystem : LayoutSystemBase
    {
        readonly List<LayoutSystemBase> children = new List<LayoutSystemBase>();
        internal DockContainer Owner;

        public SplitLayoutSystem() { }

        public SplitLayoutSystem(SizeF workingSize, Orientation splitMode, LayoutSystemBase[] layoutSystems)
        {
            WorkingSize = workingSize;
            SplitMode = splitMode;
            foreach (var ls in layoutSystems) Add(ls);
        }

        /// <summary>Vertical puts the children side by side, Horizontal one above the other.</summary>
        internal Orientation SplitMode { get; set; }
        internal ReadOnlyCollection<LayoutSystemBase> LayoutSystems => children.AsReadOnly();
        internal override DockContainer Container => Owner ?? base.Container;
        internal override bool Showing => children.Any(c => c.Showing);

        internal void Add(LayoutSystemBase ls)
        {
            ls.Parent = this;
            children.Add(ls);
            if (ls is ControlLayoutSystem c) foreach (var d in c.Controls) Container?.Adopt(d);
        }

        internal IEnumerable<ControlLayoutSystem> ControlSystems() =>
            children.SelectMany(c => c is SplitLayoutSystem s ? s.ControlSystems() : new[] { (ControlLayoutSystem)c });
    }

    public class ControlLayoutSystem : LayoutSystemBase
    {
        readonly List<DockControl> controls = new List<DockControl>();
        DockControl selected;
        internal Rectangle Title, Strip, Client, CloseButton, ListButton;
        internal readonly List<KeyValuePair<DockControl, Rectangle>> Tabs = new List<KeyValuePair<DockControl, Rectangle>>();

        public ControlLayoutSystem() { }

        public ControlLayoutSystem(SizeF workingSize, DockControl[] controls, DockControl selectedControl)
        {
            WorkingSize = workingSize;
            foreach (var c in controls) { Add(c); c.Opened = true; }
            selected = selectedControl;
        }

        internal ReadOnlyCollection<DockControl> Controls => controls.AsReadOnly();
        internal bool Collapsed { get; set; }
        internal IEnumerable<DockControl> OpenControls => controls.Where(c => c.Opened);
        internal override bool Showing => !Collapsed && OpenControls.Any();

        internal DockControl SelectedControl
        {
            get => selected != null && selected.Opened ? selected : OpenControls.FirstOrDefault();
            set => selected = value;
        }

        internal void Add(DockControl c)
        {
            controls.Add(c);
            c.Home = this;
            Container?.Adopt(c);
        }

        internal void Remove(DockControl c)
        {
            controls.Remove(c);
            c.Home = null;
            if (c.Parent == Container) Container.Controls.Remove(c);
            if (selected == c) selected = null;
            Container?.Relayout();
        }

        internal void OnClosed(DockControl c)
        {
            if (selected == c) selected = OpenControls.LastOrDefault();
            Container?.Relayout();
        }
    }

    /// <summary>Holds dock controls docked at one side of the form (or floating), lays them out and draws their title bars and tabs.</summary>
    [ToolboxItem(false)]
    public class DockContainer : ContainerControl
    {
        const int Grip = 4, BarSize = 24;
        static readonly RendererBase DefaultRenderer = new WhidbeyRenderer();
        SandDockManager manager;
        SplitLayoutSystem layout;
        int contentSize = 200, dragFrom = -1, dragSize;
        Rectangle grip, bar;
        readonly List<KeyValuePair<DockControl, Rectangle>> collapsedTabs = new List<KeyValuePair<DockControl, Rectangle>>();
        internal FloatingForm Floating;

        public DockContainer()
        {
            SetStyle(ControlStyles.AllPaintingInWmPaint | ControlStyles.OptimizedDoubleBuffer | ControlStyles.ResizeRedraw | ControlStyles.UserPaint, true);
            LayoutSystem = new SplitLayoutSystem();
        }

        internal virtual DockSituation Situation => Floating != null ? DockSituation.Floating : DockSituation.Docked;
        internal RendererBase Renderer => manager?.Renderer ?? DefaultRenderer;
        internal IEnumerable<ControlLayoutSystem> ControlSystems => layout.ControlSystems();
        bool Vertical => Dock == DockStyle.Left || Dock == DockStyle.Right;

        public SandDockManager Manager
        {
            get => manager;
            set
            {
                manager = value;
                value?.AddContainer(this);
                foreach (var c in ControlSystems.SelectMany(s => s.Controls)) if (c.Manager == null) c.Manager = value;
            }
        }

        public SplitLayoutSystem LayoutSystem
        {
            get => layout;
            set
            {
                if (layout != null) layout.Owner = null;
                layout = value;
                value.Owner = this;
                foreach (var c in ControlSystems.SelectMany(s => s.Controls)) Adopt(c);
                Relayout();
            }
        }

        /// <summary>Width (left/right) or height (top/bottom) of the docked windows, without the splitter.</summary>
        public int ContentSize
        {
            get => contentSize;
            set { contentSize = value; Relayout(); }
        }

        internal void Adopt(DockControl c)
        {
            if (c.Parent != this) Controls.Add(c);
            if (c.Manager == null && manager != null) c.Manager = manager;
        }

        internal void Relayout()
        {
            if (IsDisposed || Disposing) return;
            if (Situation == DockSituation.Docked)
            {
                bool collapsed = ControlSystems.Any(s => s.Collapsed && s.OpenControls.Any());
                int size = (layout.Showing ? contentSize + Grip : 0) + (collapsed ? BarSize : 0);
                if (Vertical) Width = size; else Height = size;
                Visible = size > 0;
            }
            else Visible = true;
            PerformLayout();
            Invalidate();
            Floating?.Sync();
            manager?.CheckActiveDocument();
        }

        protected override void OnDockChanged(EventArgs e) { base.OnDockChanged(e); Relayout(); }

        protected override void OnLayout(LayoutEventArgs e)
        {
            base.OnLayout(e);
            Rectangle r = ClientRectangle;
            grip = bar = Rectangle.Empty;
            if (Situation == DockSituation.Docked)
            {
                if (ControlSystems.Any(s => s.Collapsed && s.OpenControls.Any())) bar = Cut(ref r, BarSize, outer: true);
                if (layout.Showing) grip = Cut(ref r, Grip, outer: false);
            }
            Arrange(layout, r);
            foreach (var s in ControlSystems.ToList())
                foreach (var c in s.Controls.ToList())
                {
                    bool show = s.Showing && c == s.SelectedControl;
                    if (show) c.Bounds = s.Client;
                    c.Visible = show;
                }
            collapsedTabs.Clear();
            int pos = 2;
            foreach (var c in ControlSystems.Where(s => s.Collapsed).SelectMany(s => s.OpenControls))
            {
                int len = Math.Max(60, TextRenderer.MeasureText(c.Text, Font).Width + 28);
                collapsedTabs.Add(new KeyValuePair<DockControl, Rectangle>(c, Vertical
                    ? new Rectangle(bar.X + 1, bar.Y + pos, bar.Width - 2, len) : new Rectangle(bar.X + pos, bar.Y + 1, len, bar.Height - 2)));
                pos += len + 2;
            }
        }

        /// <summary>Takes a band off the outer (form edge) or inner side of the rectangle.</summary>
        Rectangle Cut(ref Rectangle r, int size, bool outer)
        {
            bool atStart = (Dock == DockStyle.Left || Dock == DockStyle.Top) == outer;
            Rectangle band;
            if (Vertical)
            {
                band = new Rectangle(atStart ? r.X : r.Right - size, r.Y, size, r.Height);
                r = new Rectangle(atStart ? r.X + size : r.X, r.Y, r.Width - size, r.Height);
            }
            else
            {
                band = new Rectangle(r.X, atStart ? r.Y : r.Bottom - size, r.Width, size);
                r = new Rectangle(r.X, atStart ? r.Y + size : r.Y, r.Width, r.Height - size);
            }
            return band;
        }

        void Arrange(LayoutSystemBase ls, Rectangle r)
        {
            ls.Bounds = r;
            if (ls is ControlLayoutSystem c) { ArrangeControls(c, r); return; }
            var split = (SplitLayoutSystem)ls;
            var kids = split.LayoutSystems.Where(k => k.Showing).ToList();
            bool across = split.SplitMode == Orientation.Vertical;
            float total = kids.Sum(k => across ? k.WorkingSize.Width : k.WorkingSize.Height);
            int start = across ? r.X : r.Y, full = across ? r.Width : r.Height, pos = start;
            for (int i = 0; i < kids.Count; i++)
            {
                float weight = across ? kids[i].WorkingSize.Width : kids[i].WorkingSize.Height;
                int len = i == kids.Count - 1 ? start + full - pos : (int)(full * weight / total);
                int gap = i == kids.Count - 1 ? 0 : Grip;
                Arrange(kids[i], across ? new Rectangle(pos, r.Y, len - gap, r.Height) : new Rectangle(r.X, pos, r.Width, len - gap));
                pos += len;
            }
        }

        void ArrangeControls(ControlLayoutSystem s, Rectangle r)
        {
            var rend = Renderer;
            if (Situation == DockSituation.Document)
            {
                int h = rend.DocumentTabStripSize, b = h - 4;
                s.Title = Rectangle.Empty;
                s.Strip = new Rectangle(r.X, r.Y, r.Width, h);
                s.CloseButton = new Rectangle(r.Right - b - 2, r.Y + 2, b, b);
                s.ListButton = manager?.DocumentOverflow == DocumentOverflowMode.Menu ? new Rectangle(s.CloseButton.X - b - 2, r.Y + 2, b, b) : Rectangle.Empty;
                s.Client = new Rectangle(r.X, r.Y + h, r.Width, r.Height - h);
            }
            else
            {
                int t = rend.TitleBarMetrics.Height, h = s.OpenControls.Count() > 1 ? rend.TabMetrics.Height : 0;
                s.Title = new Rectangle(r.X, r.Y, r.Width, t);
                s.CloseButton = new Rectangle(r.Right - t + 2, r.Y + 2, t - 4, t - 4);
                s.ListButton = Rectangle.Empty;
                s.Strip = new Rectangle(r.X, r.Bottom - h, r.Width, h);
                s.Client = new Rectangle(r.X, r.Y + t, r.Width, r.Height - t - h);
            }
            if (s.SelectedControl != null) s.Client = rend.AdjustDockControlClientBounds(s, s.SelectedControl, s.Client);
        }

        protected override void OnPaint(PaintEventArgs e)
        {
            var g = e.Graphics;
            var rend = Renderer;
            rend.DrawDockContainerBackground(g, this, ClientRectangle);
            if (!grip.IsEmpty) rend.DrawSplitter(Parent, this, g, grip, Vertical ? Orientation.Vertical : Orientation.Horizontal);
            if (!bar.IsEmpty)
            {
                rend.DrawAutoHideBarBackground(Parent, this, g, bar);
                var side = (DockSide)Enum.Parse(typeof(DockSide), Dock.ToString());
                foreach (var t in collapsedTabs)
                    rend.DrawCollapsedTab(g, t.Value, side, t.Key.TabImage, t.Key.Text, Font, BackColor, ForeColor, DrawItemState.Default, Vertical);
            }
            foreach (var s in ControlSystems)
            {
                s.Tabs.Clear();
                if (s.Bounds.Width <= 0 || s.Bounds.Height <= 0) continue;
                if (Situation == DockSituation.Document) PaintDocuments(g, rend, s);
                else if (s.Showing) PaintWindows(g, rend, s);
            }
        }

        void PaintDocuments(Graphics g, RendererBase rend, ControlLayoutSystem s)
        {
            rend.DrawDocumentStripBackground(g, s.Strip);
            if (!s.Showing) rend.DrawDocumentClientBackground(g, s.Client, BackColor);
            int x = s.Strip.X + 2, limit = (s.ListButton.IsEmpty ? s.CloseButton.X : s.ListButton.X) - 2;
            foreach (var c in s.OpenControls)
            {
                var state = c == s.SelectedControl ? DrawItemState.Selected : DrawItemState.Default;
                var size = rend.MeasureDocumentStripTab(g, c.TabImage, c.Text, Font, state);
                int h = Math.Min(size.Height, s.Strip.Height);
                var tab = new Rectangle(x, s.Strip.Bottom - h, Math.Min(size.Width, Math.Max(0, limit - x)), h);
                if (tab.Width > 0) rend.DrawDocumentStripTab(g, tab, tab, c.TabImage, c.Text, Font, BackColor, ForeColor, state, true);
                s.Tabs.Add(new KeyValuePair<DockControl, Rectangle>(c, tab));
                x += tab.Width;
            }
            if (!s.ListButton.IsEmpty) rend.DrawDocumentStripButton(g, s.ListButton, SandDockButtonType.ActiveFiles, DrawItemState.Default);
            if (s.SelectedControl?.AllowClose == true) rend.DrawDocumentStripButton(g, s.CloseButton, SandDockButtonType.Close, DrawItemState.Default);
        }

        void PaintWindows(Graphics g, RendererBase rend, ControlLayoutSystem s)
        {
            var sel = s.SelectedControl;
            bool focused = sel.ContainsFocus;
            rend.DrawTitleBarBackground(g, s.Title, focused);
            rend.DrawTitleBarText(g, new Rectangle(s.Title.X + 3, s.Title.Y, s.CloseButton.X - s.Title.X - 3, s.Title.Height), focused, sel.Text, Font);
            if (sel.AllowClose) rend.DrawTitleBarButton(g, s.CloseButton, SandDockButtonType.Close, DrawItemState.Default, focused, false);
            if (s.Strip.Height == 0) return;
            rend.DrawTabStripBackground(this, this, g, s.Strip, 0);
            var open = s.OpenControls.ToList();
            int x = s.Strip.X, each = s.Strip.Width / open.Count;
            foreach (var c in open)
            {
                var state = c == sel ? DrawItemState.Selected : DrawItemState.Default;
                int w = Math.Min(each, rend.MeasureTabStripTab(g, c.TabImage, c.Text, Font, state).Width);
                var tab = new Rectangle(x, s.Strip.Y + 1, w, s.Strip.Height - 2);
                rend.DrawTabStripTab(g, tab, c.TabImage, c.Text, Font, BackColor, ForeColor, state, true);
                s.Tabs.Add(new KeyValuePair<DockControl, Rectangle>(c, tab));
                x += w;
            }
        }

        protected override void OnMouseDown(MouseEventArgs e)
        {
            base.OnMouseDown(e);
            if (grip.Contains(e.Location)) { dragFrom = Vertical ? e.X : e.Y; dragSize = contentSize; Capture = true; return; }
            foreach (var t in collapsedTabs)
                if (t.Value.Contains(e.Location))
                {
                    t.Key.Collapsed = false;
                    t.Key.Activate();
                    t.Key.OnAutoHidePopupOpened(EventArgs.Empty);
                    return;
                }
            foreach (var s in ControlSystems.Where(s => s.Showing || Situation == DockSituation.Document))
            {
                bool right = e.Button == MouseButtons.Right;
                if (s.ListButton.Contains(e.Location)) { manager?.OnShowActiveFilesList(new ActiveFilesListEventArgs(this, e.Location)); return; }
                if (s.CloseButton.Contains(e.Location) && !right && s.SelectedControl?.AllowClose == true) { s.SelectedControl.Close(); return; }
                foreach (var t in s.Tabs)
                    if (t.Value.Contains(e.Location)) { Pick(t.Key, e, right); return; }
                if (s.Title.Contains(e.Location)) { Pick(s.SelectedControl, e, right); return; }
            }
        }

        void Pick(DockControl c, MouseEventArgs e, bool contextMenu)
        {
            c.Activate();
            if (contextMenu) manager?.OnShowControlContextMenu(new ShowControlContextMenuEventArgs(c, c.PointToClient(PointToScreen(e.Location))));
        }

        protected override void OnMouseMove(MouseEventArgs e)
        {
            base.OnMouseMove(e);
            if (dragFrom >= 0)
            {
                int delta = (Vertical ? e.X : e.Y) - dragFrom;
                if (Dock == DockStyle.Right || Dock == DockStyle.Bottom) delta = -delta;
                int max = manager != null && manager.MaximumDockContainerSize > 0 ? manager.MaximumDockContainerSize : int.MaxValue;
                ContentSize = Math.Max(30, Math.Min(max, dragSize + delta));
            }
            Cursor = grip.Contains(e.Location) || dragFrom >= 0 ? (Vertical ? Cursors.VSplit : Cursors.HSplit) : Cursors.Default;
        }

        protected override void OnMouseUp(MouseEventArgs e)
        {
            base.OnMouseUp(e);
            dragFrom = -1;
            Capture = false;
        }

        protected override void Dispose(bool disposing)
        {
            if (disposing) manager?.RemoveContainer(this);
            base.Dispose(disposing);
        }
    }

    /// <summary>The document area: one layout system whose controls show as tabs of a document strip.</summary>
    [ToolboxItem(false)]
    public class DocumentContainer : DockContainer
    {
        public DocumentContainer()
        {
            Dock = DockStyle.Fill;
            LayoutSystem.Add(new ControlLayoutSystem());
        }

        internal override DockSituation Situation => DockSituation.Document;
        internal ControlLayoutSystem Documents => ControlSystems.First();
    }

    /// <summary>The owned tool window that holds a floating dock control.</summary>
    internal class FloatingForm : Form
    {
        internal readonly ControlLayoutSystem LayoutSystem = new ControlLayoutSystem();
        readonly DockContainer container = new DockContainer { Dock = DockStyle.Fill };
        bool dying;

        public FloatingForm(DockControl c)
        {
            FormBorderStyle = FormBorderStyle.SizableToolWindow;
            ShowInTaskbar = false;
            StartPosition = FormStartPosition.Manual;
            Text = c.Text;
            container.Floating = this;
            container.LayoutSystem.Add(LayoutSystem);
            container.Manager = c.Manager;
            Controls.Add(container);
            Owner = c.Manager?.OwnerForm;
            var location = c.FloatingLocation;
            if (!c.FloatingLocationSet && Owner != null)
                location = new Point(Owner.Left + (Owner.Width - c.FloatingSize.Width) / 2, Owner.Top + (Owner.Height - c.FloatingSize.Height) / 2);
            Bounds = new Rectangle(location, c.FloatingSize);
        }

        /// <summary>Shows, retitles, hides or (when nothing is left in it) disposes the window.</summary>
        internal void Sync()
        {
            if (IsDisposed || dying) return;
            if (!LayoutSystem.Controls.Any()) { dying = true; BeginInvokeDispose(); return; }
            var sel = LayoutSystem.SelectedControl;
            if (sel == null) { Hide(); return; }
            Text = sel.Text;
            if (!Visible) Show();
        }

        void BeginInvokeDispose()
        {
            Hide();
            Action dispose = () =>
            {
                foreach (var c in container.Controls.OfType<DockControl>().ToList()) container.Controls.Remove(c);
                Dispose();
            };
            if (IsHandleCreated) BeginInvoke(dispose); else dispose();
        }

        protected override void OnFormClosing(FormClosingEventArgs e)
        {
            if (e.CloseReason == CloseReason.UserClosing)
            {
                e.Cancel = true;
                foreach (var c in LayoutSystem.OpenControls.ToList()) if (c.AllowClose) c.Close();
            }
            base.OnFormClosing(e);
        }

        protected override void OnMove(EventArgs e)
        {
            base.OnMove(e);
            foreach (var c in LayoutSystem.Controls) c.FloatingLocation = Location;
        }

        protected override void OnResize(EventArgs e)
        {
            base.OnResize(e);
            foreach (var c in LayoutSystem.Controls) c.FloatingSize = Size;
        }
    }
}
