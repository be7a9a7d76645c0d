// Written from its caller (MasterControlInventory, its Update Inventory Classification command).
using System;
using System.Windows.Forms;

namespace ZALDETIA.ItemMasterControl
{
    /// <summary>The usage period the items are classified by: OK hands on its start and end dates.</summary>
    public class FormUpdateInventoryClassification : Form
    {
        /// <summary>
        /// Both pickers show short dates. dtpEnd keeps the picker's default value, the current date
        /// and time.
        /// </summary>
        private readonly DateTimePicker dtpStart = new DateTimePicker { Left = 90, Top = 12, Width = 180, Format = DateTimePickerFormat.Short };
        private readonly DateTimePicker dtpEnd = new DateTimePicker { Left = 90, Top = 42, Width = 180, Format = DateTimePickerFormat.Short };

        public FormUpdateInventoryClassification()
        {
            Text = "Update Inventory Classification";
            FormBorderStyle = FormBorderStyle.FixedDialog;
            StartPosition = FormStartPosition.CenterParent;
            ClientSize = new System.Drawing.Size(284, 110);
            // From starts one year before today, so with To left as it is the default period is
            // the past year.
            dtpStart.Value = DateTime.Today.AddYears(-1);
            // OK carries DialogResult.OK and closes directly, and nothing checks that From comes
            // before To.
            Button btnOK = new Button { Left = 114, Top = 76, Text = "OK", DialogResult = DialogResult.OK };
            Button btnCancel = new Button { Left = 195, Top = 76, Text = "Cancel", DialogResult = DialogResult.Cancel };
            Controls.AddRange(new Control[] { new Label { Left = 12, Top = 15, Width = 70, Height = 15, Text = "From" }, dtpStart,
                new Label { Left = 12, Top = 45, Width = 70, Height = 15, Text = "To" }, dtpEnd, btnOK, btnCancel });
            AcceptButton = btnOK;
            CancelButton = btnCancel;
        }

        /// <summary>
        /// Both properties read the pickers live and drop the time of day, so read them after
        /// ShowDialog returns OK and before the form is disposed.
        /// </summary>
        public DateTime StartDate => dtpStart.Value.Date;
        public DateTime EndDate => dtpEnd.Value.Date;
    }
}
