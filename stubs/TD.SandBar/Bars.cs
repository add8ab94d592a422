// Stand-in for the TD.SandBar menu/toolbar library (bars, containers, manager, renderers):
// menus are MenuStrips, toolbars ToolStrips, the status bar a StatusStrip, laid out in rows by
// their DockLine inside ToolBarContainers; the manager saves and restores that layout as XML.
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing;
using System.Drawing.Drawing2D;
using System.Linq;
using System.Windows.Forms;
using System.Xml.Linq;

namespace TD.SandBar
{
    public enum ToolBarLayout { LeftToRight, TopToBottom }
    public enum ToolBarOverflow { Show, None }
    public enum Office2007ColorScheme { Blue, Black, Silver }

    public delegate void ToolBarItemEventHandler(object sender, ToolBarItemEventArgs e);

    public class ToolBar : ToolStrip
    {
        bool open = true;

        public ToolBar()
        {
            Items = new ToolbarItemCollection(base.Items);
            GripStyle = ToolStripGripStyle.Hidden;
        }

        public new ToolbarItemCollection Items { get; }
        public Guid Guid { get; set; } = Guid.NewGuid();
        public int DockLine { get; set; }
        public int DockOffset { get; set; }
        public bool AllowHorizontalDock { get; set; } = true;
        public bool AllowVerticalDock { get; set; } = true;
        public bool Closable { get; set; } = true;
        public bool DrawActionsButton { get; set; } = true;
        public bool AddRemoveButtonsVisible { get; set; } = true;
        public bool Tearable { get; set; } = true;

        public ToolBarLayout Flow
        {
            get => LayoutStyle == ToolStripLayoutStyle.VerticalStackWithOverflow ? ToolBarLayout.TopToBottom : ToolBarLayout.LeftToRight;
            set => LayoutStyle = value == ToolBarLayout.TopToBottom ? ToolStripLayoutStyle.VerticalStackWithOverflow : ToolStripLayoutStyle.HorizontalStackWithOverflow;
        }

        public ToolBarOverflow Overflow
        {
            get => CanOverflow ? ToolBarOverflow.Show : ToolBarOverflow.None;
            set => CanOverflow = value != ToolBarOverflow.None;
        }

        /// <summary>True unless the bar was hidden (Hide or Visible = False), whether or not its form shows.</summary>
        public bool IsOpen => open;

        protected override void SetVisibleCore(bool value)
        {
            open = value;
            base.SetVisibleCore(value);
            Parent?.PerformLayout();
        }

        public event ToolBarItemEventHandler ButtonClick;
        internal void RaiseButtonClick(ToolbarItemBase item) => ButtonClick?.Invoke(this, new ToolBarItemEventArgs(item));
    }

    public class MenuBar : MenuStrip
    {
        bool open = true;
        readonly Dictionary<Control, MenuBarItem> contextMenus = new Dictionary<Control, MenuBarItem>();

        public MenuBar()
        {
            Items = new ToolbarItemCollection(base.Items);
        }

        public new ToolbarItemCollection Items { get; }
        public Guid Guid { get; set; } = Guid.NewGuid();
        internal int DockLine { get; set; }
        internal int DockOffset { get; set; }
        public bool IsOpen => open;
        Form ownerForm;

        public Form OwnerForm
        {
            get => ownerForm;
            set { ownerForm = value; if (value != null && value.MainMenuStrip == null) value.MainMenuStrip = this; }
        }

        protected override void SetVisibleCore(bool value)
        {
            open = value;
            base.SetVisibleCore(value);
            Parent?.PerformLayout();
        }

        /// <summary>Makes a menu of this bar the right-click menu of a control.</summary>
        public void SetSandBarMenu(Control control, MenuBarItem menu)
        {
            if (!contextMenus.ContainsKey(control))
                control.MouseUp += (s, e) =>
                {
                    if (e.Button == MouseButtons.Right && contextMenus.TryGetValue(control, out var m) && m != null)
                        m.Show(control, e.Location);
                };
            contextMenus[control] = menu;
        }
    }

    public class StatusBar : StatusStrip
    {
        public StatusBar()
        {
            Items = new ToolbarItemCollection(base.Items);
        }

        public new ToolbarItemCollection Items { get; }
        public Guid Guid { get; set; } = Guid.NewGuid();
        public Form OwnerForm { get; set; }
    }

    /// <summary>Holds the bars docked at one side of a form, in rows ordered by DockLine and DockOffset.</summary>
    public class ToolBarContainer : Panel
    {
        SandBarManager manager;
        public Guid Guid { get; set; } = Guid.NewGuid();

        public SandBarManager Manager
        {
            get => manager;
            set
            {
                manager = value;
                if (!value.Containers.Contains(this)) value.Containers.Add(this);
                if (value.Renderer != null) foreach (var t in Controls.OfType<ToolStrip>()) t.Renderer = value.Renderer;
            }
        }

        internal static int Line(Control c) => c is ToolBar t ? t.DockLine : c is MenuBar m ? m.DockLine : 0;
        internal static int Offset(Control c) => c is ToolBar t ? t.DockOffset : c is MenuBar m ? m.DockOffset : 0;
        static bool IsOpen(Control c) => c is ToolBar t ? t.IsOpen : !(c is MenuBar m) || m.IsOpen;

        protected override void OnControlAdded(ControlEventArgs e)
        {
            if (e.Control is ToolStrip t)
            {
                t.Dock = DockStyle.None;
                if (manager?.Renderer != null) t.Renderer = manager.Renderer;
            }
            base.OnControlAdded(e);
            PerformLayout();
        }

        protected override void OnLayout(LayoutEventArgs e)
        {
            base.OnLayout(e);
            bool vertical = Dock == DockStyle.Left || Dock == DockStyle.Right;
            var bars = Controls.Cast<Control>().Where(IsOpen).OrderBy(Line).ThenBy(Offset).ToList();
            int along = 0, across = 0, thickness = 0, line = int.MinValue;
            foreach (var bar in bars)
            {
                if (Line(bar) != line) { across += thickness; along = 0; thickness = 0; line = Line(bar); }
                Size size = bar.GetPreferredSize(Size.Empty);
                if (bar is ToolStrip strip && !vertical)
                    size.Height = strip.Items.Cast<ToolStripItem>().Where(i => i.Available)
                        .Select(i => i.GetPreferredSize(Size.Empty).Height + i.Margin.Vertical).DefaultIfEmpty(16).Max() + strip.Padding.Vertical + 2;
                if (bar is ToolStrip t && t.Stretch && !vertical) size.Width = Math.Max(size.Width, ClientSize.Width - along);
                bar.Bounds = vertical ? new Rectangle(across, along, size.Width, size.Height) : new Rectangle(along, across, size.Width, size.Height);
                along += vertical ? size.Height : size.Width;
                thickness = Math.Max(thickness, vertical ? size.Width : size.Height);
            }
            int total = across + thickness;
            if (vertical && Width != total) Width = total;
            else if (!vertical && Height != total) Height = total;
        }
    }

    /// <summary>Keeps the form's bar containers, gives their bars one renderer, and saves/restores where the bars are.</summary>
    public class SandBarManager : Component
    {
        internal readonly List<ToolBarContainer> Containers = new List<ToolBarContainer>();
        RendererBase renderer;

        public SandBarManager() { }
        public SandBarManager(IContainer container) { container.Add(this); }

        public Form OwnerForm { get; set; }

        public RendererBase Renderer
        {
            get => renderer;
            set
            {
                renderer = value;
                foreach (var bar in Containers.SelectMany(c => c.Controls.OfType<ToolStrip>())) bar.Renderer = value;
            }
        }

        public ToolBar[] GetToolBars() => Containers.SelectMany(c => c.Controls.OfType<ToolBar>()).ToArray();

        static Guid BarGuid(Control c) => c is ToolBar t ? t.Guid : c is MenuBar m ? m.Guid : Guid.Empty;

        public string GetLayout() =>
            new XElement("SandBarLayout", Containers.SelectMany(c => c.Controls.OfType<ToolStrip>().Select(b =>
                new XElement("Bar", new XAttribute("Guid", BarGuid(b)), new XAttribute("Container", c.Guid),
                    new XAttribute("Line", ToolBarContainer.Line(b)), new XAttribute("Offset", ToolBarContainer.Offset(b)),
                    new XAttribute("Visible", b is ToolBar t ? t.IsOpen : !(b is MenuBar m) || m.IsOpen))))).ToString();

        public void SetLayout(string layout)
        {
            var bars = Containers.SelectMany(c => c.Controls.OfType<ToolStrip>()).ToDictionary(BarGuid);
            foreach (var e in XElement.Parse(layout).Elements("Bar"))
            {
                if (!bars.TryGetValue(Guid.Parse((string)e.Attribute("Guid")), out var bar)) continue;
                var container = Containers.FirstOrDefault(c => c.Guid == Guid.Parse((string)e.Attribute("Container")));
                if (container != null && bar.Parent != container) container.Controls.Add(bar);
                if (bar is ToolBar t) { t.DockLine = (int)e.Attribute("Line"); t.DockOffset = (int)e.Attribute("Offset"); }
                if (bar is MenuBar m) { m.DockLine = (int)e.Attribute("Line"); m.DockOffset = (int)e.Attribute("Offset"); }
                bar.Visible = (bool)e.Attribute("Visible");
            }
            foreach (var c in Containers) c.PerformLayout();
        }
    }

    public class RendererBase : ToolStripProfessionalRenderer { }
    public class Office2002Renderer : RendererBase { }
    public class WhidbeyRenderer : RendererBase { }

    /// <summary>Renderer with settable menu, toolbar and highlight colours and an overridable menu separator.</summary>
    public class Office2007Renderer : RendererBase
    {
        public Office2007ColorScheme ColorScheme { get; set; }
        public Color MenuBackgroundColor { get; set; } = SystemColors.Menu;
        public Color ToolBarGradientColor1 { get; set; } = SystemColors.ControlLightLight;
        public Color ToolBarGradientColor2 { get; set; } = SystemColors.Control;
        public Color HighlightBorderColor { get; set; } = SystemColors.Highlight;

        public virtual void DrawMenuSeparator(Graphics graphics, Rectangle bounds, int marginWidth, bool rightToLeft) =>
            graphics.DrawLine(SystemPens.ControlDark, bounds.X + marginWidth, bounds.Y, bounds.Right - 2, bounds.Y);

        protected override void OnRenderSeparator(ToolStripSeparatorRenderEventArgs e)
        {
            if (e.ToolStrip is ToolStripDropDownMenu menu && !e.Vertical)
                DrawMenuSeparator(e.Graphics, new Rectangle(0, e.Item.Height / 2, e.Item.Width, 1),
                    menu.ShowImageMargin ? menu.Padding.Left + 24 : 0, e.Item.RightToLeft == RightToLeft.Yes);
            else base.OnRenderSeparator(e);
        }

        protected override void OnRenderToolStripBackground(ToolStripRenderEventArgs e)
        {
            if (e.ToolStrip is ToolStripDropDown)
                using (var b = new SolidBrush(MenuBackgroundColor)) e.Graphics.FillRectangle(b, e.AffectedBounds);
            else if (e.ToolStrip is StatusStrip || e.AffectedBounds.Height <= 0 || e.AffectedBounds.Width <= 0) base.OnRenderToolStripBackground(e);
            else
                using (var b = new LinearGradientBrush(e.AffectedBounds, ToolBarGradientColor1, ToolBarGradientColor2, LinearGradientMode.Vertical))
                    e.Graphics.FillRectangle(b, e.AffectedBounds);
        }

        void Highlight(ToolStripItemRenderEventArgs e)
        {
            if (e.Item.Selected || e.Item.Pressed)
                using (var p = new Pen(HighlightBorderColor)) e.Graphics.DrawRectangle(p, 0, 0, e.Item.Width - 1, e.Item.Height - 1);
        }

        protected override void OnRenderButtonBackground(ToolStripItemRenderEventArgs e) { base.OnRenderButtonBackground(e); Highlight(e); }
        protected override void OnRenderMenuItemBackground(ToolStripItemRenderEventArgs e) { base.OnRenderMenuItemBackground(e); Highlight(e); }
    }
}
