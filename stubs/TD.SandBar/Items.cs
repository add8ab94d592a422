// Stand-in for the TD.SandBar menu/toolbar library (items): each SandBar item wraps one
// Windows Forms ToolStripItem, so menus, toolbars and the status bar are real ToolStrips.
using System;
using System.Collections;
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;

namespace TD.SandBar
{
    public enum AutoToggleType { None, Standard }

    public class MenuPopupEventArgs : EventArgs { }

    public class ToolBarItemEventArgs : EventArgs
    {
        public ToolBarItemEventArgs(ToolbarItemBase item) { Item = item; }
        public ToolbarItemBase Item { get; }
    }

    public delegate void MenuPopupEventHandler(object sender, MenuPopupEventArgs e);

    /// <summary>Base of every bar item: text, image, visibility, grouping and the Activate event.</summary>
    [ToolboxItem(false), DesignTimeVisible(false)]
    public abstract class ToolbarItemBase : Component
    {
        internal readonly ToolStripItem Strip;
        internal readonly ToolStripSeparator Separator = new ToolStripSeparator { Available = false };
        internal ToolbarItemCollection Owner;
        bool beginGroup, visible = true;

        protected ToolbarItemBase(ToolStripItem strip)
        {
            Strip = strip;
            Strip.Click += (s, e) => OnActivate(EventArgs.Empty);
        }

        public event EventHandler Activate;
        internal ToolBar OwnerBar => Strip.Owner as ToolBar;

        protected virtual void OnActivate(EventArgs e)
        {
            Activate?.Invoke(this, e);
            OwnerBar?.RaiseButtonClick(this);
        }

        public void PerformActivate() => OnActivate(EventArgs.Empty);

        public string Text { get => Strip.Text; set => Strip.Text = value; }
        public Image Image { get => Strip.Image; set => Strip.Image = value; }
        public string ToolTipText { get => Strip.ToolTipText; set => Strip.ToolTipText = value; }
        public bool Enabled { get => Strip.Enabled; set => Strip.Enabled = value; }
        public Font Font { get => Strip.Font; set => Strip.Font = value; }
        public Color ForeColor { get => Strip.ForeColor; set => Strip.ForeColor = value; }
        public object Tag { get; set; }

        public bool Visible
        {
            get => visible;
            set { visible = value; Strip.Available = value; Owner?.ShowSeparators(); }
        }

        public bool BeginGroup
        {
            get => beginGroup;
            set { beginGroup = value; Owner?.ShowSeparators(); }
        }

        protected override void Dispose(bool disposing)
        {
            if (disposing) { Strip.Dispose(); Separator.Dispose(); }
            base.Dispose(disposing);
        }
    }

    /// <summary>The items of a bar or menu; each item brings its group separator, shown when the item begins a group after other visible items.</summary>
    public class ToolbarItemCollection : IEnumerable<ToolbarItemBase>
    {
        readonly List<ToolbarItemBase> list = new List<ToolbarItemBase>();
        readonly ToolStripItemCollection target;

        internal ToolbarItemCollection(ToolStripItemCollection target) { this.target = target; }

        public int Count => list.Count;
        public ToolbarItemBase this[int index] => list[index];
        public void Add(ToolbarItemBase item) => Insert(list.Count, item);

        /// <summary>Adds a plain menu entry with the given text.</summary>
        public MenuButtonItem Add(string text)
        {
            var item = new MenuButtonItem(text);
            Add(item);
            return item;
        }

        public void AddRange(ToolbarItemBase[] items)
        {
            foreach (var i in items) Add(i);
        }

        public void Insert(int index, ToolbarItemBase item)
        {
            int at = index < list.Count ? target.IndexOf(list[index].Separator) : target.Count;
            list.Insert(index, item);
            item.Owner = this;
            target.Insert(at, item.Separator);
            target.Insert(at + 1, item.Strip);
            ShowSeparators();
        }

        internal void ShowSeparators()
        {
            bool before = false;
            foreach (var i in list)
            {
                i.Separator.Available = before && i.BeginGroup && i.Visible;
                before |= i.Visible;
            }
        }

        public void Remove(ToolbarItemBase item)
        {
            if (!list.Remove(item)) return;
            item.Owner = null;
            target.Remove(item.Separator);
            target.Remove(item.Strip);
            ShowSeparators();
        }

        public void Clear()
        {
            foreach (var i in list.ToArray()) Remove(i);
        }

        public IEnumerator<ToolbarItemBase> GetEnumerator() => list.GetEnumerator();
        IEnumerator IEnumerable.GetEnumerator() => list.GetEnumerator();
    }

    /// <summary>A menu entry whose dropdown may be filled by BeforePopup handlers.</summary>
    internal class PopupMenuItem : ToolStripMenuItem
    {
        internal Func<bool> HasPopupHandlers = () => false;
        public override bool HasDropDownItems => base.HasDropDownItems || HasPopupHandlers();
    }

    /// <summary>Common code of the items that own a dropdown menu.</summary>
    public abstract class PopupItemBase : ToolbarItemBase
    {
        protected PopupItemBase(ToolStripDropDownItem strip) : base(strip)
        {
            Items = new ToolbarItemCollection(strip.DropDownItems);
            strip.DropDownOpening += (s, e) => OnBeforePopup(new MenuPopupEventArgs());
            if (strip is PopupMenuItem p) p.HasPopupHandlers = () => BeforePopup != null;
        }

        public ToolbarItemCollection Items { get; }
        public event MenuPopupEventHandler BeforePopup;
        protected virtual void OnBeforePopup(MenuPopupEventArgs e) => BeforePopup?.Invoke(this, e);

        /// <summary>Shows the item's menu as a popup at a point of a control, detached from the item until it closes.</summary>
        public void Show(Control control, Point position)
        {
            OnBeforePopup(new MenuPopupEventArgs());
            var menu = ((ToolStripDropDownItem)Strip).DropDown;
            menu.OwnerItem = null;
            ToolStripDropDownClosedEventHandler reattach = null;
            reattach = (s, e) => { menu.Closed -= reattach; menu.OwnerItem = Strip; };
            menu.Closed += reattach;
            menu.Show(control, position);
        }
    }

    public class MenuBarItem : PopupItemBase
    {
        public MenuBarItem() : base(new PopupMenuItem()) { }
        public MenuBarItem(string text) : this() { Text = text; }
    }

    /// <summary>A menu that is only shown as a popup (never on the bar itself).</summary>
    public class ContextMenuBarItem : MenuBarItem
    {
        public ContextMenuBarItem() { Strip.Available = false; }
    }

    public class MenuButtonItem : PopupItemBase
    {
        public MenuButtonItem() : base(new PopupMenuItem()) { }
        public MenuButtonItem(string text) : this() { Text = text; }

        ToolStripMenuItem Menu => (ToolStripMenuItem)Strip;
        public bool Checked { get => Menu.Checked; set => Menu.Checked = value; }
        Icon icon;
        public Icon Icon { get => icon; set { icon = value; Image = value?.ToBitmap(); } }

        public Shortcut Shortcut
        {
            get => (Shortcut)Menu.ShortcutKeys;
            set
            {
                if (ToolStripManager.IsValidShortcut((Keys)value))
                {
                    Menu.ShortcutKeys = (Keys)value;
                    // Mono answers a shortcut only for items that had it when added to their menu: add it again.
                    var items = Menu.Owner?.Items; int at = items?.IndexOf(Menu) ?? -1;
                    if (at >= 0) { items.RemoveAt(at); items.Insert(at, Menu); }
                }
                else Menu.ShortcutKeyDisplayString = value == Shortcut.None ? null : value.ToString();
            }
        }
    }

    /// <summary>A toolbar button with a dropdown menu.</summary>
    public class DropDownMenuItem : PopupItemBase
    {
        public DropDownMenuItem() : base(new ToolStripDropDownButton()) { }
    }

    public class ButtonItem : ToolbarItemBase
    {
        public ButtonItem() : base(new ToolStripButton()) { }

        ToolStripButton Button => (ToolStripButton)Strip;
        public bool Checked { get => Button.Checked; set => Button.Checked = value; }

        /// <summary>The menu item whose Activate this button raises too.</summary>
        public MenuButtonItem BuddyMenu { get; set; }

        public AutoToggleType AutoToggle
        {
            get => Button.CheckOnClick ? AutoToggleType.Standard : AutoToggleType.None;
            set => Button.CheckOnClick = value != AutoToggleType.None;
        }

        public bool Stretch { get; set; }

        protected override void OnActivate(EventArgs e)
        {
            base.OnActivate(e);
            BuddyMenu?.PerformActivate();
        }
    }

    public class LabelItem : ToolbarItemBase
    {
        protected LabelItem(ToolStripItem strip) : base(strip) { }
    }

    public class StatusBarItem : LabelItem
    {
        public StatusBarItem() : base(new ToolStripStatusLabel { TextAlign = ContentAlignment.MiddleLeft }) { }

        public bool Stretch { get => ((ToolStripStatusLabel)Strip).Spring; set => ((ToolStripStatusLabel)Strip).Spring = value; }

        public int MinimumSize
        {
            get => Strip.Width;
            set { Strip.AutoSize = false; Strip.Width = value; }
        }
    }

    public class ComboBoxItem : ToolbarItemBase
    {
        public ComboBoxItem() : base(new ToolStripControlHost(new ComboBox()))
        {
            ComboBox.SelectionChangeCommitted += (s, e) => OnActivate(EventArgs.Empty);
        }

        public ComboBox ComboBox => (ComboBox)((ToolStripControlHost)Strip).Control;
        public ComboBox.ObjectCollection Items => ComboBox.Items;
        public ComboBoxStyle DropDownStyle { get => ComboBox.DropDownStyle; set => ComboBox.DropDownStyle = value; }
        public int ControlHeight { get => ComboBox.Height; set => ComboBox.Height = value; }
        public int MinimumControlWidth { get => ComboBox.Width; set => ComboBox.Width = Strip.Width = value; }
        public int MinimumSize { get; set; }
    }
}
