// Stand-in for the TD.SandDock docking library (manager): knows the dock controls and
// containers of a form, creates the document area and new side containers, raises the
// activation and menu events, and saves/restores the layout as an XML string.
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing;
using System.Globalization;
using System.Linq;
using System.Windows.Forms;
using System.Xml.Linq;
using TD.SandDock.Rendering;

namespace TD.SandDock
{
    public class SandDockManager : Component
    {
        readonly List<DockControl> controls = new List<DockControl>();
        readonly List<DockContainer> containers = new List<DockContainer>();
        RendererBase renderer = new WhidbeyRenderer();
        Control dockSystemContainer;
        DockControl lastActivated, activeDocument;

        public Form OwnerForm { get; set; }
        public DocumentContainer DocumentContainer { get; private set; }
        public DocumentOverflowMode DocumentOverflow { get; set; } = DocumentOverflowMode.Scrollable;
        public bool IntegralClose { get; set; }
        public int MaximumDockContainerSize { get; set; } = 500;
        /// <summary>When set, GetLayout records the open documents and SetLayout puts documents back as recorded.</summary>
        public bool SerializeTabbedDocuments { get; set; }

        public event DockControlEventHandler DockControlActivated;
        public event EventHandler ActiveTabbedDocumentChanged;
        public event ShowControlContextMenuEventHandler ShowControlContextMenu;
        public event ActiveFilesListEventHandler ShowActiveFilesList;

        /// <summary>The control (usually the form) whose edges windows dock to; the document area fills its middle.</summary>
        public Control DockSystemContainer
        {
            get => dockSystemContainer;
            set
            {
                dockSystemContainer = value;
                if (DocumentContainer == null) DocumentContainer = new DocumentContainer { Manager = this };
                value.Controls.Add(DocumentContainer);
                value.Controls.SetChildIndex(DocumentContainer, 0);
            }
        }

        public RendererBase Renderer
        {
            get => renderer;
            set
            {
                renderer.MetricsChanged -= RelayoutAll;
                renderer = value ?? new WhidbeyRenderer();
                renderer.MetricsChanged += RelayoutAll;
                RelayoutAll(this, EventArgs.Empty);
            }
        }

        void RelayoutAll(object sender, EventArgs e)
        {
            foreach (var c in containers.ToList()) c.Relayout();
        }

        public DockControl ActiveTabbedDocument => DocumentContainer?.Documents.SelectedControl;

        public DockControl[] GetDockControls() => controls.ToArray();
        public DockControl[] GetDockControls(DockSituation situation) => controls.Where(c => c.DockSituation == situation).ToArray();

        internal ControlLayoutSystem DocumentSystem
        {
            get
            {
                if (DocumentContainer == null) DockSystemContainer = OwnerForm;
                return DocumentContainer.Documents;
            }
        }

        internal void Register(DockControl c) { if (!controls.Contains(c)) controls.Add(c); }
        internal void Unregister(DockControl c) { controls.Remove(c); if (lastActivated == c) lastActivated = null; }
        internal void AddContainer(DockContainer c) { if (!containers.Contains(c)) containers.Add(c); }
        internal void RemoveContainer(DockContainer c) => containers.Remove(c);

        internal void NotifyActivated(DockControl c)
        {
            if (c == lastActivated) return;
            lastActivated = c;
            foreach (var k in containers) k.Invalidate();
            DockControlActivated?.Invoke(this, new DockControlEventArgs(c));
        }

        internal void CheckActiveDocument()
        {
            if (ActiveTabbedDocument == activeDocument) return;
            activeDocument = ActiveTabbedDocument;
            ActiveTabbedDocumentChanged?.Invoke(this, EventArgs.Empty);
        }

        protected internal virtual void OnShowControlContextMenu(ShowControlContextMenuEventArgs e) => ShowControlContextMenu?.Invoke(this, e);
        protected internal virtual void OnShowActiveFilesList(ActiveFilesListEventArgs e) => ShowActiveFilesList?.Invoke(this, e);

        IEnumerable<DockContainer> SideContainers =>
            containers.Where(c => !c.IsDisposed && c.Situation == DockSituation.Docked && c.Parent == dockSystemContainer)
                .OrderBy(c => dockSystemContainer.Controls.GetChildIndex(c));

        /// <summary>A new layout system at a side of the form, in that side's container (made if missing).</summary>
        internal ControlLayoutSystem NewDockedSystem(DockSide side)
        {
            var dock = (DockStyle)Enum.Parse(typeof(DockStyle), side.ToString());
            var container = SideContainers.FirstOrDefault(c => c.Dock == dock) ?? AddSideContainer(dock, SideContainers.Count());
            var ls = new ControlLayoutSystem();
            container.LayoutSystem.Add(ls);
            return ls;
        }

        DockContainer AddSideContainer(DockStyle dock, int order)
        {
            var c = new DockContainer { Dock = dock, Manager = this };
            if (dockSystemContainer == null) DockSystemContainer = OwnerForm;
            dockSystemContainer.Controls.Add(c);
            dockSystemContainer.Controls.SetChildIndex(c, order + 1);
            return c;
        }

        static string Num(float f) => f.ToString(CultureInfo.InvariantCulture);
        static float Num(XAttribute a) => float.Parse((string)a, CultureInfo.InvariantCulture);

        XElement Save(LayoutSystemBase ls) => ls is SplitLayoutSystem s
            ? new XElement("Split", new XAttribute("Mode", s.SplitMode), new XAttribute("W", Num(s.WorkingSize.Width)), new XAttribute("H", Num(s.WorkingSize.Height)), s.LayoutSystems.Select(Save))
            : new XElement("Controls", new XAttribute("W", Num(ls.WorkingSize.Width)), new XAttribute("H", Num(ls.WorkingSize.Height)),
                new XAttribute("Collapsed", ((ControlLayoutSystem)ls).Collapsed), new XAttribute("Selected", ((ControlLayoutSystem)ls).SelectedControl?.Guid ?? Guid.Empty),
                ((ControlLayoutSystem)ls).Controls.Select(c => new XElement("Control", new XAttribute("Guid", c.Guid))));

        /// <summary>The side containers with their layout systems, and every window's place, open state and floating bounds.</summary>
        public string GetLayout()
        {
            var root = new XElement("SandDockLayout");
            foreach (var c in SideContainers)
                root.Add(new XElement("Container", new XAttribute("Dock", c.Dock), new XAttribute("Size", c.ContentSize), Save(c.LayoutSystem)));
            foreach (var d in controls.Where(d => SerializeTabbedDocuments ? !(d.DockSituation == DockSituation.Document && !d.PersistState) : d.DockSituation != DockSituation.Document))
                root.Add(new XElement("Window", new XAttribute("Guid", d.Guid), new XAttribute("Situation", d.DockSituation), new XAttribute("Open", d.IsOpen),
                    new XAttribute("X", d.FloatingLocation.X), new XAttribute("Y", d.FloatingLocation.Y),
                    new XAttribute("W", d.FloatingSize.Width), new XAttribute("H", d.FloatingSize.Height)));
            return root.ToString();
        }

        LayoutSystemBase Load(XElement e, Dictionary<Guid, DockControl> known, HashSet<Guid> open)
        {
            var size = new SizeF(Num(e.Attribute("W")), Num(e.Attribute("H")));
            if (e.Name == "Split")
                return new SplitLayoutSystem(size, (Orientation)Enum.Parse(typeof(Orientation), (string)e.Attribute("Mode")),
                    e.Elements().Select(k => Load(k, known, open)).ToArray());
            var ls = new ControlLayoutSystem { WorkingSize = size, Collapsed = (bool)e.Attribute("Collapsed") };
            foreach (var g in e.Elements("Control").Select(k => Guid.Parse((string)k.Attribute("Guid"))))
                if (known.TryGetValue(g, out var c)) { ls.Add(c); c.Opened = open.Contains(g); c.LastDocked = ls; }
            known.TryGetValue(Guid.Parse((string)e.Attribute("Selected")), out var sel);
            ls.SelectedControl = sel;
            return ls;
        }

        /// <summary>Puts the windows named in a GetLayout string back where it recorded them.</summary>
        public void SetLayout(string layout)
        {
            var root = XElement.Parse(layout);
            var windows = root.Elements("Window").ToDictionary(w => Guid.Parse((string)w.Attribute("Guid")));
            var known = controls.Where(c => windows.ContainsKey(c.Guid) && (SerializeTabbedDocuments || c.DockSituation != DockSituation.Document))
                .GroupBy(c => c.Guid).ToDictionary(g => g.Key, g => g.First());
            var open = new HashSet<Guid>(windows.Values.Where(w => (bool)w.Attribute("Open")).Select(w => Guid.Parse((string)w.Attribute("Guid"))));
            if (SerializeTabbedDocuments)
                foreach (var d in GetDockControls(DockSituation.Document).Where(d => !known.ContainsKey(d.Guid))) d.Hide(false);
            foreach (var c in known.Values) c.Home?.Remove(c);
            foreach (var c in SideContainers.Where(c => !c.ControlSystems.Any(s => s.Controls.Any())).ToList())
            {
                c.Parent.Controls.Remove(c);
                c.Dispose();
            }
            int order = SideContainers.Count();
            foreach (var e in root.Elements("Container"))
            {
                var c = AddSideContainer((DockStyle)Enum.Parse(typeof(DockStyle), (string)e.Attribute("Dock")), order++);
                c.LayoutSystem = (SplitLayoutSystem)Load(e.Element("Split"), known, open);
                c.ContentSize = (int)e.Attribute("Size");
            }
            foreach (var c in known.Values)
            {
                var w = windows[c.Guid];
                c.FloatingLocation = new Point((int)w.Attribute("X"), (int)w.Attribute("Y"));
                c.FloatingSize = new Size((int)w.Attribute("W"), (int)w.Attribute("H"));
                var situation = (DockSituation)Enum.Parse(typeof(DockSituation), (string)w.Attribute("Situation"));
                bool isOpen = open.Contains(c.Guid);
                if (situation == DockSituation.Floating && isOpen) c.OpenFloating(WindowOpenMethod.OnScreen);
                else if (situation == DockSituation.Document && isOpen) c.OpenDocument(WindowOpenMethod.OnScreen);
                else if (c.Home == null) c.Opened = false;
                c.ReportSituation();
            }
            RelayoutAll(this, EventArgs.Empty);
        }
    }
}
