/*
 * Shows a dialog whose OK button counts down once per second and clicks itself at zero. A
 * non-positive count keeps the default of 15.
 */
using System;
using System.Windows.Forms;

namespace ZALDETIA.Autoloader
{
    public partial class FormUpdatesAvailable : Form
    {
        public FormUpdatesAvailable(int countdownSeconds)
        {
            this.InitializeComponent();

            if (countdownSeconds > 0)
                m_iCountdownSeconds = countdownSeconds;

            // The original caption is kept so each tick rebuilds it, giving for example "Text
            // (14)" rather than appending again.
            this.m_sDownloadNowButtonText = this.btnNow.Text;
            this.btnNow.Text += "  (" + m_iCountdownSeconds.ToString() + ")";
        }

        private int m_iCountdownSeconds = 15;
        private string m_sDownloadNowButtonText;

        private void tmrTimer_Tick(object sender, EventArgs e)
        {
            m_iCountdownSeconds--;

            this.btnNow.Text = this.m_sDownloadNowButtonText + "  (" + 
                this.m_iCountdownSeconds.ToString() + ")";

            if (m_iCountdownSeconds <= 0)
                this.btnNow.PerformClick();
        }
    }
}
