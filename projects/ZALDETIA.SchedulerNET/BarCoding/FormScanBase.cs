using System.Drawing;
using System.Windows.Forms;

namespace ZALDETIA.SchedulerNET.BarCoding
{
    /// <summary>
    /// The base of the scan forms that derive from it (written from its callers): the scan status strip at
    /// the top, whose input line collects the scanner's keys and hands the scan to OnKeyEnter on
    /// Enter, and the Clear and Done buttons, which the derived form places. The derived form's
    /// OnClearClick, OnFormClosing and OnFormActivated run on those events.
    /// </summary>
    public class FormScanBase : System.Windows.Forms.Form
    {
        protected ScanStatusControl scanStatusControl;
        protected Button btnClear;
        protected Button btnDone;
        private string m_sInput = string.Empty;

        public FormScanBase()
        {
            scanStatusControl = new ScanStatusControl { Dock = DockStyle.Top, Height = 72 };
            btnClear = new Button { Name = "btnClear", Text = "Clear", Size = new Size(67, 24) };
            btnDone = new Button { Name = "btnDone", Text = "Done", Size = new Size(67, 24) };
            Controls.Add(scanStatusControl);
            Controls.Add(btnClear);
            Controls.Add(btnDone);
            scanStatusControl.KeyPressEvent += (sender, e) => OnScanKey(e.KeyChar);
            scanStatusControl.GrabFocus += ResetFocus;
            btnClear.Click += (sender, e) => { OnClearClick(); ResetFocus(); };
            btnDone.Click += (sender, e) => Close();
            FormClosing += (sender, e) => { if (!OnFormClosing()) e.Cancel = true; };
            Activated += (sender, e) => { OnFormActivated(); ResetFocus(); };
        }

        /// <summary>A key of the scanner: Enter hands the collected scan on (cleared once read), Backspace takes one back.</summary>
        protected void OnScanKey(char key)
        {
            if (key == (char)13)
            {
                string input = m_sInput;
                ClearInformation();
                OnKeyEnter(input);
                return;
            }
            if (key == (char)8)
                m_sInput = m_sInput.Length > 0 ? m_sInput.Substring(0, m_sInput.Length - 1) : m_sInput;
            else if (!char.IsControl(key))
                m_sInput += key;
            scanStatusControl.UpdateInputLabel(m_sInput);
        }

        /// <summary>Shows the result of a scan in the scan status panel.</summary>
        protected void UpdateScanStatus(string Message, Color PanelColor)
        {
            scanStatusControl.UpdateScanStatusLabel(Message);
            scanStatusControl.UpdateScanStatusPanelColor(PanelColor);
        }

        /// <summary>Gives the focus back to the input line, where the scanner's keys arrive.</summary>
        protected void ResetFocus()
        {
            scanStatusControl.SetDefaultFocusControl();
        }

        /// <summary>Clears the scan typed so far.</summary>
        protected void ClearInformation()
        {
            m_sInput = string.Empty;
            scanStatusControl.UpdateInputLabel(string.Empty);
        }

        protected virtual void OnClearClick() { }
        protected virtual void OnFormActivated() { }
        protected virtual bool OnFormClosing() { return true; }
        protected virtual void OnKeyEnter(string s) { }
    }
}
