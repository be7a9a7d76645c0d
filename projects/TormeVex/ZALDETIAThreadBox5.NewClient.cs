using System;
using System.Windows.Forms;

namespace TormeVex
{
    /// <summary>
    /// Written from its callers: the box ZALDETIA.AdministrativeUI's client form shows modally while a pool thread does the work
    /// (its duplicate client check): ZALDETIAThreadBox4's message, bar and Cancel button, the bar running. The worker runs its delegates on the
    /// box through Invoke once UICreated, and not after Canceled.
    /// </summary>
    public class ZALDETIAThreadBox5 : ZALDETIAThreadBox4
    {
        private volatile bool m_bUICreated;
        private volatile bool m_bCanceled;

        public ZALDETIAThreadBox5(string sMessage, string sCaption) : base(sMessage, sCaption)
        {
            SetProgressBarStyleToMarquee();
            ((Button)CancelButton).Click += delegate { m_bCanceled = true; };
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
