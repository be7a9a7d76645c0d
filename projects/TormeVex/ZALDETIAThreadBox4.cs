using System.Drawing;
using System.Windows.Forms;

namespace TormeVex
{
    /// <summary>
    /// The progress box a screen shows while its background worker loads or saves: a message label over a
    /// progress bar and a Cancel button (ZALDETIA.ApplicationObject's ZALDETIAThreadBox3 is the box with a log). The screen shows it
    /// modally and hides it from the worker's completed handler.
    /// </summary>
    public class ZALDETIAThreadBox4 : Form
    {
        private readonly Label lblMessage;
        private readonly ProgressBar pbProgress;
        private readonly Button btnCancel;

        public ZALDETIAThreadBox4(string sMessage, string sCaption)
        {
            lblMessage = new Label { Location = new Point(12, 9), Size = new Size(360, 20), Text = sMessage };
            pbProgress = new ProgressBar { Location = new Point(12, 34), Size = new Size(360, 20) };
            btnCancel = new Button { Location = new Point(297, 62), Size = new Size(75, 24), Text = "&Cancel", DialogResult = DialogResult.Cancel };
            Controls.AddRange(new Control[] { lblMessage, pbProgress, btnCancel });
            CancelButton = btnCancel;
            ClientSize = new Size(384, 96);
            FormBorderStyle = FormBorderStyle.FixedToolWindow;
            MaximizeBox = false;
            MinimizeBox = false;
            ShowInTaskbar = false;
            StartPosition = FormStartPosition.CenterParent;
            Text = sCaption;
        }

        /// <summary>Whether the box offers Cancel.</summary>
        public bool CancelButtonVisible
        {
            get { return btnCancel.Visible; }
            set { btnCancel.Visible = value; }
        }

        /// <summary>The bar runs without an end, for work whose length is not known.</summary>
        public void SetProgressBarStyleToMarquee()
        {
            pbProgress.Style = ProgressBarStyle.Marquee;
        }

        /// <summary>The message over the bar (a worker's progress report, on the screen's thread).</summary>
        public void SetLabelValue(string text)
        {
            lblMessage.Text = text;
        }
    }
}
