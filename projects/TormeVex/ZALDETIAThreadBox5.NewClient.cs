using System;
using System.Drawing;
using System.Windows.Forms;

namespace TormeVex
{
    /// <summary>
    /// Written from its callers (in no part): the box 032's client form shows modally while a pool thread does the work
    /// (its duplicate client check), a message over a running bar and a Cancel button. The worker runs its delegates on the
    /// box through Invoke once UICreated, and not after Canceled.
    /// </summary>
    public class ZALDETIAThreadBox5 : Form
    {
        private volatile bool m_bUICreated;
        private volatile bool m_bCanceled;

        public ZALDETIAThreadBox5(string sMessage, string sCaption)
        {
            Label lblMessage = new Label { Location = new Point(12, 9), Size = new Size(360, 20), Text = sMessage };
            ProgressBar pbProgress = new ProgressBar { Location = new Point(12, 34), Size = new Size(360, 20), Style = ProgressBarStyle.Marquee };
            Button btnCancel = new Button { Location = new Point(297, 62), Size = new Size(75, 24), Text = "&Cancel", DialogResult = DialogResult.Cancel };
            btnCancel.Click += delegate { m_bCanceled = true; };
            Controls.AddRange(new Control[] { lblMessage, pbProgress, btnCancel });
            CancelButton = btnCancel;
            ClientSize = new Size(384, 96);
            FormBorderStyle = FormBorderStyle.FixedToolWindow;
            ShowInTaskbar = false;
            StartPosition = FormStartPosition.CenterParent;
            Text = sCaption;
        }

        /// <summary>The box is shown: a worker's Invoke reaches it.</summary>
        public bool UICreated { get { return m_bUICreated; } }

        /// <summary>The user cancelled the box.</summary>
        public bool Canceled { get { return m_bCanceled; } }

        protected override void OnShown(EventArgs e)
        {
            base.OnShown(e);
            m_bUICreated = true;
        }
    }
}
