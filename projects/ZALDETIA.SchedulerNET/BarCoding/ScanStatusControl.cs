using System;
using System.Drawing;
using System.Windows.Forms;

namespace ZALDETIA.SchedulerNET
{
    /// <summary>Raised when the scan status control asks its form to give it the focus back.</summary>
    public delegate void OnGrabFocusHandler();

    /// <summary>
    /// The status strip of the bar-coding scan forms, written from its callers: the form's state (ready
    /// or unable to scan, in a coloured panel), the result of the last scan (in a coloured panel)
    /// and the input line. The scanner types into the input box; each key is handed on to the form
    /// through KeyPressEvent, which collects the code and acts on Enter.
    /// </summary>
    public class ScanStatusControl : UserControl
    {
        private readonly Panel panelFormStatus = new Panel { Name = "panelFormStatus", Dock = DockStyle.Top, Height = 24 };
        private readonly Label lblFormStatus = new Label { Name = "lblFormStatus", Dock = DockStyle.Fill, TextAlign = ContentAlignment.MiddleLeft };
        private readonly Panel panelScanStatus = new Panel { Name = "panelScanStatus", Dock = DockStyle.Top, Height = 24 };
        private readonly Label lblScanStatus = new Label { Name = "lblScanStatus", Dock = DockStyle.Fill, TextAlign = ContentAlignment.MiddleLeft };
        private readonly Panel panelInput = new Panel { Dock = DockStyle.Fill };
        private readonly Label lblStatusInput = new Label { Text = "Input:", AutoSize = true, Top = 6 };
        private readonly Label lblInput = new Label { Name = "lblInput", AutoSize = true, Top = 6 };
        private readonly TextBox txtInput = new TextBox { Name = "txtInput", Width = 1, Top = 4, BorderStyle = BorderStyle.None };

        /// <summary>Each key typed or scanned into the control.</summary>
        public event KeyPressEventHandler KeyPressEvent;
        /// <summary>Raised when the user clicks the status panels.</summary>
        public event OnGrabFocusHandler GrabFocus;

        public ScanStatusControl()
        {
            panelFormStatus.Controls.Add(lblFormStatus);
            panelScanStatus.Controls.Add(lblScanStatus);
            panelInput.Controls.Add(txtInput);
            panelInput.Controls.Add(lblInput);
            panelInput.Controls.Add(lblStatusInput);
            Controls.Add(panelInput);
            Controls.Add(panelScanStatus);
            Controls.Add(panelFormStatus);
            txtInput.KeyPress += (sender, e) =>
            {
                e.Handled = true;
                if (KeyPressEvent != null)
                    KeyPressEvent(this, e);
            };
            foreach (Control c in new Control[] { panelFormStatus, lblFormStatus, panelScanStatus, lblScanStatus, panelInput, lblInput, lblStatusInput })
                c.Click += (sender, e) => { if (GrabFocus != null) GrabFocus(); };
            InputBoxLeft = 53;
        }

        /// <summary>Left edge of the "Input:" label.</summary>
        public int StatusInputLabelLeft
        {
            get { return lblStatusInput.Left; }
            set { lblStatusInput.Left = value; }
        }

        /// <summary>Left edge of the input text.</summary>
        public int InputBoxLeft
        {
            get { return lblInput.Left; }
            set { lblInput.Left = value; txtInput.Left = value; }
        }

        public void UpdateFormStatusLabel(string text) { lblFormStatus.Text = text; }
        public void UpdateFormStatusPanelColor(Color color) { panelFormStatus.BackColor = color; }
        public void UpdateScanStatusLabel(string text) { lblScanStatus.Text = text; }
        public void UpdateScanStatusPanelColor(Color color) { panelScanStatus.BackColor = color; }
        public void UpdateInputLabel(string text) { lblInput.Text = text; }

        /// <summary>Puts the focus on the input box, where the scanner's keys arrive.</summary>
        public void SetDefaultFocusControl()
        {
            ActiveControl = txtInput;
            txtInput.Focus();
        }

        protected override void OnGotFocus(EventArgs e)
        {
            base.OnGotFocus(e);
            txtInput.Focus();
        }
    }
}

namespace ZALDETIA.SchedulerNET.BarCoding
{
    /// <summary>The scan forms name the status control in this namespace too; it is the same control.</summary>
    public class ScanStatusControl : ZALDETIA.SchedulerNET.ScanStatusControl
    {
    }
}
