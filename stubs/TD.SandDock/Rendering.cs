// Stand-in for the TD.SandDock docking library (renderers): the drawing and metrics that the
// stand-in's dock containers, document strip and tab strips ask for; skins override them.
using System;
using System.Drawing;
using System.Windows.Forms;

namespace TD.SandDock.Rendering
{
    public enum SandDockButtonType { Close, Pin, ScrollLeft, ScrollRight, WindowPosition, ActiveFiles }

    /// <summary>Size of a strip or bar and the padding of its contents.</summary>
    public class BoxModel
    {
        public BoxModel(int height, Padding padding) { Height = height; Padding = padding; }
        public int Height { get; }
        public Padding Padding { get; }
    }

    public abstract class RendererBase
    {
        public event EventHandler MetricsChanged;
        Size imageSize = new Size(16, 16);

        public Size ImageSize
        {
            get => imageSize;
            set { imageSize = value; OnMetricsChanged(EventArgs.Empty); }
        }

        protected static int FontHeight => SystemFonts.MessageBoxFont.Height;
        protected internal virtual void OnMetricsChanged(EventArgs e) => MetricsChanged?.Invoke(this, e);

        protected internal virtual BoxModel TitleBarMetrics => new BoxModel(Math.Max(FontHeight, ImageSize.Height) + 6, new Padding(3));
        protected internal virtual BoxModel TabMetrics => new BoxModel(Math.Max(FontHeight, ImageSize.Height) + 6, new Padding(4, 2, 4, 2));
        protected internal virtual int DocumentTabStripSize => Math.Max(FontHeight, ImageSize.Height) + 8;
        protected internal virtual int DocumentTabSize => DocumentTabStripSize - 2;
        public virtual Size TabControlPadding => new Size(3, 3);

        protected internal virtual Rectangle AdjustDockControlClientBounds(ControlLayoutSystem layoutSystem, DockControl control, Rectangle clientBounds) => clientBounds;

        static Size Measure(Graphics graphics, Image image, string text, Font font, int height, int extra)
        {
            int width = TextRenderer.MeasureText(graphics, text ?? "", font).Width + extra + (image != null ? 20 : 0);
            return new Size(width, height);
        }

        internal static void DrawTab(Graphics graphics, Rectangle bounds, Image image, string text, Font font, Color backColor, Color foreColor, DrawItemState state)
        {
            bool selected = (state & DrawItemState.Selected) != 0;
            using (var b = new SolidBrush(selected ? SystemColors.Window : backColor)) graphics.FillRectangle(b, bounds);
            graphics.DrawRectangle(SystemPens.ControlDark, bounds.X, bounds.Y, bounds.Width - 1, bounds.Height - 1);
            int x = bounds.X + 4;
            if (image != null) { graphics.DrawImage(image, x, bounds.Y + (bounds.Height - 16) / 2, 16, 16); x += 20; }
            TextRenderer.DrawText(graphics, text, font, new Rectangle(x, bounds.Y, bounds.Right - x, bounds.Height), foreColor,
                TextFormatFlags.VerticalCenter | TextFormatFlags.EndEllipsis | TextFormatFlags.SingleLine);
        }

        static void DrawButton(Graphics graphics, Rectangle bounds, SandDockButtonType buttonType, DrawItemState state, Color color)
        {
            if ((state & DrawItemState.HotLight) != 0) graphics.DrawRectangle(SystemPens.Highlight, bounds.X, bounds.Y, bounds.Width - 1, bounds.Height - 1);
            var r = Rectangle.Inflate(bounds, -4, -4);
            using (var p = new Pen(color, 2))
                switch (buttonType)
                {
                    case SandDockButtonType.Close:
                        graphics.DrawLine(p, r.Left, r.Top, r.Right, r.Bottom);
                        graphics.DrawLine(p, r.Left, r.Bottom, r.Right, r.Top);
                        break;
                    case SandDockButtonType.ActiveFiles:
                        graphics.FillPolygon(new SolidBrush(color), new[] { new Point(r.Left, r.Top + 2), new Point(r.Right, r.Top + 2), new Point(r.Left + r.Width / 2, r.Bottom - 1) });
                        break;
                    default:
                        graphics.DrawRectangle(p, r);
                        break;
                }
        }

        // Docked windows: title bar, tab strip, splitter and container.
        protected internal virtual void DrawDockContainerBackground(Graphics graphics, DockContainer container, Rectangle bounds) => graphics.FillRectangle(SystemBrushes.Control, bounds);
        protected internal virtual void DrawSplitter(Control container, Control control, Graphics graphics, Rectangle bounds, Orientation orientation) => graphics.FillRectangle(SystemBrushes.Control, bounds);

        protected internal virtual void DrawTitleBarBackground(Graphics graphics, Rectangle bounds, bool focused) =>
            graphics.FillRectangle(focused ? SystemBrushes.ActiveCaption : SystemBrushes.InactiveCaption, bounds);

        protected internal virtual void DrawTitleBarText(Graphics graphics, Rectangle bounds, bool focused, string text, Font font) =>
            TextRenderer.DrawText(graphics, text, font, bounds, focused ? SystemColors.ActiveCaptionText : SystemColors.InactiveCaptionText,
                TextFormatFlags.VerticalCenter | TextFormatFlags.EndEllipsis | TextFormatFlags.SingleLine);

        protected internal virtual void DrawTitleBarButton(Graphics graphics, Rectangle bounds, SandDockButtonType buttonType, DrawItemState state, bool focused, bool toggled) =>
            DrawButton(graphics, bounds, buttonType, state, focused ? SystemColors.ActiveCaptionText : SystemColors.InactiveCaptionText);

        protected internal virtual void DrawTabStripBackground(Control container, Control control, Graphics graphics, Rectangle bounds, int selectedTabOffset) =>
            graphics.FillRectangle(SystemBrushes.ControlDark, bounds);

        protected internal virtual Size MeasureTabStripTab(Graphics graphics, Image image, string text, Font font, DrawItemState state) =>
            Measure(graphics, image, text, font, TabMetrics.Height, 10);

        protected internal virtual void DrawTabStripTab(Graphics graphics, Rectangle bounds, Image image, string text, Font font, Color backColor, Color foreColor, DrawItemState state, bool drawSeparator) =>
            DrawTab(graphics, bounds, image, text, font, backColor, foreColor, state);

        // Auto-hide bar with the tabs of collapsed windows.
        protected internal virtual void DrawAutoHideBarBackground(Control container, Control autoHideBar, Graphics graphics, Rectangle bounds) =>
            graphics.FillRectangle(SystemBrushes.ControlDark, bounds);

        protected internal virtual void DrawCollapsedTab(Graphics graphics, Rectangle bounds, DockSide dockSide, Image image, string text, Font font, Color backColor, Color foreColor, DrawItemState state, bool vertical)
        {
            if (!vertical) { DrawTab(graphics, bounds, image, text, font, backColor, foreColor, state); return; }
            using (var b = new SolidBrush(backColor)) graphics.FillRectangle(b, bounds);
            if (image != null) graphics.DrawImage(image, bounds.X + (bounds.Width - 16) / 2, bounds.Y + 2, 16, 16);
            using (var f = new StringFormat(StringFormatFlags.DirectionVertical)) using (var b = new SolidBrush(foreColor))
                graphics.DrawString(text, font, b, new Rectangle(bounds.X, bounds.Y + 20, bounds.Width, bounds.Height - 20), f);
        }

        // Document area: strip of document tabs, its buttons and the client background.
        protected internal virtual void DrawDocumentStripBackground(Graphics graphics, Rectangle bounds) => graphics.FillRectangle(SystemBrushes.ControlDark, bounds);

        protected internal virtual Size MeasureDocumentStripTab(Graphics graphics, Image image, string text, Font font, DrawItemState state) =>
            Measure(graphics, image, text, font, DocumentTabSize, 16);

        protected internal virtual void DrawDocumentStripTab(Graphics graphics, Rectangle bounds, Rectangle contentBounds, Image image, string text, Font font, Color backColor, Color foreColor, DrawItemState state, bool drawSeparator) =>
            DrawTab(graphics, bounds, image, text, font, backColor, foreColor, state);

        protected internal virtual void DrawDocumentStripButton(Graphics graphics, Rectangle bounds, SandDockButtonType buttonType, DrawItemState state) =>
            DrawButton(graphics, bounds, buttonType, state, SystemColors.ControlText);

        protected internal virtual void DrawDocumentClientBackground(Graphics graphics, Rectangle bounds, Color backColor)
        {
            using (var b = new SolidBrush(backColor)) graphics.FillRectangle(b, bounds);
        }

        // Stand-alone tab controls.
        public virtual void DrawTabControlBackground(Graphics graphics, Rectangle bounds, Color backColor, bool client)
        {
            using (var b = new SolidBrush(backColor)) graphics.FillRectangle(b, bounds);
        }

        public virtual Size MeasureTabControlTab(Graphics graphics, Image image, string text, Font font, DrawItemState state) =>
            Measure(graphics, image, text, font, TabMetrics.Height, 12);

        public virtual void DrawTabControlButton(Graphics graphics, Rectangle bounds, SandDockButtonType buttonType, DrawItemState state) =>
            DrawButton(graphics, bounds, buttonType, state, SystemColors.ControlText);

        public virtual void DrawFakeTabControlBackgroundExtension(Graphics graphics, Rectangle bounds, Color backColor) =>
            DrawTabControlBackground(graphics, bounds, backColor, false);
    }

    /// <summary>Flat grey look.</summary>
    public class EverettRenderer : RendererBase { }

    /// <summary>Look with a lighter document area.</summary>
    public class WhidbeyRenderer : RendererBase
    {
        protected internal override void DrawDocumentStripBackground(Graphics graphics, Rectangle bounds) => graphics.FillRectangle(SystemBrushes.Control, bounds);
    }
}
