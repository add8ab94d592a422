// Stand-in for the TD.SandDock docking library (tab control): a Windows Forms TabControl whose
// pages carry a tab image and whose selection is reported as SelectedPage/SelectedPageChanged.
using System;
using System.Drawing;
using System.Windows.Forms;
using TD.SandDock.Rendering;

namespace TD.SandDock
{
    public enum TabLayout { SingleLineFixed, SingleLineScrolling, MultipleLine }

    public class TabControl : System.Windows.Forms.TabControl
    {
        public TabControl()
        {
            DrawMode = TabDrawMode.OwnerDrawFixed;
            Padding = new Point(14, 4);
        }

        public RendererBase Renderer { get; set; }

        public TabLayout TabLayout
        {
            get => Multiline ? TabLayout.MultipleLine : TabLayout.SingleLineScrolling;
            set => Multiline = value == TabLayout.MultipleLine;
        }

        public TabPage SelectedPage
        {
            get => SelectedTab as TabPage;
            set => SelectedTab = value;
        }

        public event EventHandler SelectedPageChanged;

        protected override void OnSelectedIndexChanged(EventArgs e)
        {
            base.OnSelectedIndexChanged(e);
            SelectedPageChanged?.Invoke(this, e);
        }

        protected override void OnDrawItem(DrawItemEventArgs e)
        {
            var page = TabPages[e.Index];
            RendererBase.DrawTab(e.Graphics, e.Bounds, (page as TabPage)?.TabImage, page.Text, Font, SystemColors.Control, ForeColor, e.State);
            base.OnDrawItem(e);
        }
    }

    public class TabPage : System.Windows.Forms.TabPage
    {
        Image tabImage;

        public Image TabImage
        {
            get => tabImage;
            set { tabImage = value; Parent?.Invalidate(); }
        }
    }
}
