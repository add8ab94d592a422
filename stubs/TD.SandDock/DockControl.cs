// Stand-in for the TD.SandDock docking library (windows): a DockControl lives in one
// ControlLayoutSystem of a dock container (docked at a side, floating, or the document area)
// and is opened, selected, activated, closed and moved between those places from code.
using System;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;

namespace TD.SandDock
{
    public enum DockSituation { None, Docked, Document, Floating, Documenting = Document }
    public enum DockSide { None, Top, Bottom, Left, Right }
    public enum DockControlCloseAction { HideOnly, Dispose, HideDockControl }
    public enum WindowOpenMethod { OnScreen, OnScreenSelect, OnScreenActivate, Activate, OnScreenFloating }
    public enum DocumentOverflowMode { None, Scrollable, Menu }

    public class DockingRules
    {
        public bool AllowDockLeft { get; set; } = true;
        public bool AllowDockRight { get; set; } = true;
        public bool AllowDockTop { get; set; } = true;
        public bool AllowDockBottom { get; set; } = true;
        public bool AllowFloat { get; set; } = true;
        public bool AllowTab { get; set; } = true;
    }

    public class DockControlEventArgs : EventArgs
    {
        public DockControlEventArgs(DockControl dockControl) { DockControl = dockControl; }
        public DockControl DockControl { get; }
    }

    public class DockControlClosingEventArgs : DockControlEventArgs
    {
        public DockControlClosingEventArgs(DockControl dockControl) : base(dockControl) { }
        public bool Cancel { get; set; }
    }

    public class ShowControlContextMenuEventArgs : DockControlEventArgs
    {
        public ShowControlContextMenuEventArgs(DockControl dockControl, Point position) : base(dockControl) { Position = position; }
        /// <summary>Where the menu goes, in the DockControl's coordinates.</summary>
        public Point Position { get; }
    }

    public class ActiveFilesListEventArgs : EventArgs
    {
        public ActiveFilesListEventArgs(Control control, Point position) { Control = control; Position = position; }
        public Control Control { get; }
        public Point Position { get; }
    }

    public delegate void DockControlEventHandler(object sender, DockControlEventArgs e);
    public delegate void DockControlClosingEventHandler(object sender, DockControlClosingEventArgs e);
    public delegate void ShowControlContextMenuEventHandler(object sender, ShowControlContextMenuEventArgs e);
    public delegate void ActiveFilesListEventHandler(object sender, ActiveFilesListEventArgs e);

    [ToolboxItem(false)]
    public abstract class DockControl : ContainerControl
    {
        SandDockManager manager;
        Image tabImage;
        DockSituation reported;
        /// <summary>The layout system the control belongs to, open or closed; LastDocked is where OpenDocked goes back to.</summary>
        internal ControlLayoutSystem Home, LastDocked;
        internal bool Opened;

        public SandDockManager Manager
        {
            get => manager;
            set { if (manager == value) return; manager?.Unregister(this); manager = value; value?.Register(this); }
        }

        public Guid Guid { get; set; } = Guid.NewGuid();
        public string ToolTipText { get; set; }
        public Size FloatingSize { get; set; } = new Size(250, 400);
        Point floatingLocation;
        internal bool FloatingLocationSet;

        public Point FloatingLocation
        {
            get => floatingLocation;
            set { floatingLocation = value; FloatingLocationSet = true; }
        }
        public DockControlCloseAction CloseAction { get; set; }
        public DockingRules DockingRules { get; set; } = new DockingRules();
        public bool PersistState { get; set; }
        public bool AllowClose { get; set; } = true;
        public Control PrimaryControl { get; set; }

        public Image TabImage
        {
            get => tabImage;
            set { tabImage = value; Home?.Container?.Invalidate(); }
        }

        public bool IsOpen => Opened && Home?.Container != null;
        public DockSituation DockSituation => IsOpen ? Home.Container.Situation : DockSituation.None;

        public bool Collapsed
        {
            get => Home != null && Home.Collapsed;
            set { if (Home != null && Home.Collapsed != value) { Home.Collapsed = value; Home.Container?.Relayout(); } }
        }

        public event DockControlClosingEventHandler Closing;
        public event EventHandler Closed, DockSituationChanged, AutoHidePopupOpened;

        protected virtual void OnClosing(DockControlClosingEventArgs e) => Closing?.Invoke(this, e);
        protected virtual void OnClosed(EventArgs e) => Closed?.Invoke(this, e);
        protected virtual void OnDockSituationChanged(EventArgs e) => DockSituationChanged?.Invoke(this, e);
        protected internal virtual void OnAutoHidePopupOpened(EventArgs e) => AutoHidePopupOpened?.Invoke(this, e);

        internal void ReportSituation()
        {
            if (reported == DockSituation) return;
            reported = DockSituation;
            OnDockSituationChanged(EventArgs.Empty);
        }

        bool Alive(ControlLayoutSystem ls) => ls?.Container != null && !ls.Container.IsDisposed;

        /// <summary>Moves the control, without events, into a layout system and opens it there.</summary>
        internal void MoveTo(ControlLayoutSystem target)
        {
            if (Home != target) { Home?.Remove(this); target.Add(this); }
            if (Home.Container.Situation == DockSituation.Docked) LastDocked = Home;
            Opened = true;
            Home.SelectedControl = this;
            Home.Container.Relayout();
            ReportSituation();
        }

        void Show(WindowOpenMethod method)
        {
            Home.SelectedControl = this;
            Home.Container.Relayout();
            if (method != WindowOpenMethod.OnScreen && method != WindowOpenMethod.OnScreenSelect) Activate();
        }

        public void Open() => Open(WindowOpenMethod.OnScreenActivate);

        public void Open(WindowOpenMethod method)
        {
            if (!IsOpen)
            {
                if (Alive(Home)) MoveTo(Home);
                else if (this is TabbedDocument) { OpenDocument(method); return; }
                else if (Alive(LastDocked)) MoveTo(LastDocked);
                else MoveTo(Manager.NewDockedSystem(DockSide.Right));
            }
            Show(method);
        }

        public void OpenDocked() => OpenDocked(WindowOpenMethod.OnScreenActivate);

        public void OpenDocked(WindowOpenMethod method)
        {
            if (DockSituation != DockSituation.Docked)
                MoveTo(Alive(LastDocked) ? LastDocked : Manager.NewDockedSystem(DockSide.Right));
            Show(method);
        }

        public void OpenFloating() => OpenFloating(WindowOpenMethod.OnScreenActivate);

        public void OpenFloating(WindowOpenMethod method)
        {
            if (DockSituation != DockSituation.Floating)
                MoveTo(Alive(Home) && Home.Container.Situation == DockSituation.Floating ? Home : new FloatingForm(this).LayoutSystem);
            Show(method);
        }

        public void OpenDocument(WindowOpenMethod method)
        {
            if (DockSituation != DockSituation.Document) MoveTo(Manager.DocumentSystem);
            Show(method);
        }

        /// <summary>Brings the control to the front of its layout system and gives it the focus.</summary>
        public void Activate()
        {
            if (!IsOpen) { Open(WindowOpenMethod.OnScreenSelect); if (!IsOpen) return; }
            Home.SelectedControl = this;
            Home.Container.Relayout();
            Home.Container.Floating?.Activate();
            if (PrimaryControl != null && PrimaryControl.CanFocus) PrimaryControl.Focus();
            else if (!ContainsFocus) SelectNextControl(null, true, true, true, false);
            manager?.NotifyActivated(this);
        }

        protected override void OnEnter(EventArgs e)
        {
            base.OnEnter(e);
            manager?.NotifyActivated(this);
        }

        /// <summary>Closes the control unless a Closing handler cancels; then hides or disposes it as CloseAction says.</summary>
        public void Close()
        {
            if (!IsOpen) return;
            var e = new DockControlClosingEventArgs(this);
            OnClosing(e);
            if (e.Cancel || !IsOpen) return;
            Hide(true);
        }

        internal void Hide(bool raiseClosed)
        {
            Opened = false;
            Home.OnClosed(this);
            ReportSituation();
            if (raiseClosed) OnClosed(EventArgs.Empty);
            if (CloseAction == DockControlCloseAction.Dispose) Dispose();
        }

        protected override void OnTextChanged(EventArgs e)
        {
            base.OnTextChanged(e);
            Home?.Container?.Invalidate();
        }

        protected override void Dispose(bool disposing)
        {
            if (disposing)
            {
                Home?.Remove(this);
                Manager = null;
            }
            base.Dispose(disposing);
        }
    }

    /// <summary>A tool window that docks at a side of the form or floats.</summary>
    public class DockableWindow : DockControl { }

    /// <summary>A window shown as a tab of the document area.</summary>
    public class TabbedDocument : DockControl
    {
        public TabbedDocument() { CloseAction = DockControlCloseAction.Dispose; }
    }

    /// <summary>A dockable window designed like a UserControl.</summary>
    public class UserDockableWindow : DockableWindow { }

    /// <summary>A tabbed document designed like a UserControl.</summary>
    public class UserTabbedDocument : TabbedDocument { }
}
