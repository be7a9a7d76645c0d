using System.Drawing;
using System.Windows.Forms;

namespace ZALDETIA.SchedulerNET.BaseSchedulesModuleRevised
{
    /// <summary>
    /// Written from its caller (FormRelease: Edit Quantity to Print on the paperwork, label and cut list
    /// lists). A number under the caller's caption and label, OK keeping it.
    /// </summary>
    public class FormSetSelectedItems : TrackingDialog
    {
        private readonly Label lblValue = new Label { Dock = DockStyle.Top, Name = "lblValue" };
        private readonly NumericUpDown nudValue = new NumericUpDown { Dock = DockStyle.Top, Maximum = int.MaxValue, Name = "nudValue" };

        public FormSetSelectedItems() : base(string.Empty, new Panel())
        {
            Size = new Size(300, 130);
            Controls[0].Controls.Add(nudValue);
            Controls[0].Controls.Add(lblValue);
        }

        public void Initialize(int Value) { nudValue.Value = Value; }

        public string FormText { set { Text = value; } }

        public string Label { set { lblValue.Text = value; } }

        public int SelectedItems => (int)nudValue.Value;
    }
}
