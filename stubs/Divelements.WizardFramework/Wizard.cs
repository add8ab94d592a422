// Stand-in for the Divelements.WizardFramework wizard control: pages linked by NextPage and
// PreviousPage, a header with the page's title and description, and Back / Next (Finish) /
// Cancel buttons that raise the page and wizard events and close the owner form.
using System;
using System.ComponentModel;
using System.Drawing;
using System.Linq;
using System.Windows.Forms;

namespace Divelements.WizardFramework
{
    public enum WizardUserExperienceType { Wizard97, Web, MicrosoftWord }

    public class Wizard : ContainerControl
    {
        readonly Panel header = new Panel { Dock = DockStyle.Top, Height = 58, BackColor = SystemColors.Window };
        readonly Label title = new Label { Dock = DockStyle.Top, Height = 24, Font = new Font(SystemFonts.MessageBoxFont, FontStyle.Bold), Padding = new Padding(12, 6, 0, 0) };
        readonly Label description = new Label { Dock = DockStyle.Fill, Padding = new Padding(24, 4, 0, 0) };
        readonly FlowLayoutPanel buttons = new FlowLayoutPanel { Dock = DockStyle.Bottom, Height = 40, FlowDirection = FlowDirection.RightToLeft, Padding = new Padding(6) };
        readonly Button back = new Button { Text = "< &Back" }, next = new Button { Text = "&Next >" }, cancel = new Button { Text = "Cancel" };
        WizardPage current;

        public Wizard()
        {
            Dock = DockStyle.Fill;
            header.Controls.Add(description);
            header.Controls.Add(title);
            buttons.Controls.AddRange(new Control[] { cancel, next, back });
            Controls.Add(header);
            Controls.Add(buttons);
            back.Click += (s, e) => MoveBack();
            next.Click += (s, e) => MoveNext();
            cancel.Click += (s, e) => { OnCancel(EventArgs.Empty); Close(DialogResult.Cancel); };
        }

        public Form OwnerForm { get; set; }
        public int AnimationTime { get; set; }
        public WizardUserExperienceType UserExperienceType { get; set; }

        public event EventHandler Finish, Cancel;
        protected virtual void OnFinish(EventArgs e) => Finish?.Invoke(this, e);
        protected virtual void OnCancel(EventArgs e) => Cancel?.Invoke(this, e);

        protected override void OnControlAdded(ControlEventArgs e)
        {
            base.OnControlAdded(e);
            if (!(e.Control is WizardPage page)) return;
            page.Dock = DockStyle.Fill;
            page.Visible = false;
            Controls.SetChildIndex(page, 0);
        }

        protected override void OnCreateControl()
        {
            base.OnCreateControl();
            if (current != null) return;
            var pages = Controls.OfType<WizardPage>().Reverse().ToList();
            Display(pages.FirstOrDefault(p => p is IntroductionPage) ?? pages.FirstOrDefault(p => p.PreviousPage == null) ?? pages.FirstOrDefault());
        }

        void Display(WizardPage page)
        {
            if (page == null) return;
            page.OnBeforeDisplay(EventArgs.Empty);
            if (current != null && current != page) current.Visible = false;
            current = page;
            page.Visible = true;
            header.Visible = !(page is IntroductionPage || page is FinishPage);
            title.Text = page.Text;
            description.Text = page.Description;
            UpdateButtons();
            page.SelectNextControl(null, true, true, true, false);
        }

        internal void UpdateButtons()
        {
            if (current == null) return;
            bool last = current is FinishPage || current.NextPage == null;
            back.Enabled = current.PreviousPage != null && current.AllowMovePrevious;
            next.Text = last ? "&Finish" : "&Next >";
            next.Enabled = current.AllowMoveNext;
            if (OwnerForm != null) { OwnerForm.AcceptButton = next; OwnerForm.CancelButton = cancel; }
        }

        void MoveNext()
        {
            var e = new CancelEventArgs();
            current.OnBeforeMoveNext(e);
            if (e.Cancel) return;
            if (current is FinishPage || current.NextPage == null) { OnFinish(EventArgs.Empty); Close(DialogResult.OK); }
            else Display(current.NextPage);
        }

        void MoveBack()
        {
            if (current.PreviousPage != null) Display(current.PreviousPage);
        }

        void Close(DialogResult result)
        {
            var form = OwnerForm ?? FindForm();
            if (form == null) return;
            form.DialogResult = result;
            form.Close();
        }
    }

    public class WizardPage : ContainerControl
    {
        bool allowMoveNext = true, allowMovePrevious = true;

        public string Description { get; set; }
        public WizardPage NextPage { get; set; }
        public WizardPage PreviousPage { get; set; }

        public bool AllowMoveNext
        {
            get => allowMoveNext;
            set { allowMoveNext = value; (Parent as Wizard)?.UpdateButtons(); }
        }

        public bool AllowMovePrevious
        {
            get => allowMovePrevious;
            set { allowMovePrevious = value; (Parent as Wizard)?.UpdateButtons(); }
        }

        public event EventHandler BeforeDisplay;
        public event CancelEventHandler BeforeMoveNext;
        protected internal virtual void OnBeforeDisplay(EventArgs e) => BeforeDisplay?.Invoke(this, e);
        protected internal virtual void OnBeforeMoveNext(CancelEventArgs e) => BeforeMoveNext?.Invoke(this, e);
    }

    /// <summary>A page with a large title and a paragraph of text, and no header.</summary>
    public abstract class TextPage : WizardPage
    {
        readonly Label heading = new Label { Dock = DockStyle.Top, Height = 40, Font = new Font(SystemFonts.MessageBoxFont.FontFamily, 14f), Padding = new Padding(12, 8, 0, 0) };
        protected readonly Label Body = new Label { Dock = DockStyle.Top, Height = 120, Padding = new Padding(14, 8, 14, 0) };

        protected TextPage()
        {
            Controls.Add(Body);
            Controls.Add(heading);
        }

        protected override void OnTextChanged(EventArgs e) { base.OnTextChanged(e); heading.Text = Text; }
    }

    public class IntroductionPage : TextPage
    {
        public string IntroductionText { get => Body.Text; set => Body.Text = value; }
    }

    public class FinishPage : TextPage
    {
        public string FinishText { get => Body.Text; set => Body.Text = value; }
    }
}
