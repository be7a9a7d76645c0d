/*
 * A fixed-size dialog with labelled rows for view, copies and printer, a default-printer checkbox,
 * and Clear, OK and Cancel buttons. The caller must assign Views before ViewID, because ViewID can
 * only select a view that is already listed. It then reads the properties back after OK, checking
 * ClearedFields to learn that Clear emptied them.
 */
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Drawing.Printing;
using System.Windows.Forms;
using ZALDETIA.View;

namespace ZALDETIA.SchedulerNET
{
    /// <summary>
    /// Written from its caller, ZALDETIA.SchedulerNET's ScheduleCutListControl (a schedule report's settings); in no
    /// part: the view the report prints from, how many copies and on which printer (or the default
    /// one); Clear empties them, and the caller then takes the report's own printer back.
    /// </summary>
    public class FormReportSettings : Form
    {
        private readonly ComboBox cboView = new ComboBox { Name = "cboView", DropDownStyle = ComboBoxStyle.DropDownList, DisplayMember = "Name" };
        /// <summary>
        /// Copies range from 0 to 999. The QuantityToPrint setter clamps to these bounds because
        /// NumericUpDown throws when Value is set outside them.
        /// </summary>
        private readonly NumericUpDown nudQuantity = new NumericUpDown { Name = "nudQuantity", Minimum = 0, Maximum = 999 };
        /// <summary>
        /// This box is not a DropDownList, so the user can type a name that is not installed, and
        /// PrinterName accepts any text.
        /// </summary>
        private readonly ComboBox cboPrinter = new ComboBox { Name = "cboPrinter" };
        private readonly CheckBox chkDefaultPrinter = new CheckBox { Name = "chkDefaultPrinter", Text = "Default printer" };

        public FormReportSettings(SchedulerConfiguration Configuration)
        {
            Text = "Report Settings";
            ClientSize = new Size(330, 170);
            FormBorderStyle = FormBorderStyle.FixedDialog;
            StartPosition = FormStartPosition.CenterParent;
            MinimizeBox = MaximizeBox = false;
            AddRow("View", cboView, 12);
            AddRow("Copies", nudQuantity, 42);
            AddRow("Printer", cboPrinter, 72);
            chkDefaultPrinter.SetBounds(100, 100, 200, 22);
            // Ticking Default printer only disables the printer box. Its text is kept, so
            // PrinterName still returns it.
            chkDefaultPrinter.CheckedChanged += (s, e) => cboPrinter.Enabled = !chkDefaultPrinter.Checked;
            foreach (string printer in PrinterSettings.InstalledPrinters)
                cboPrinter.Items.Add(printer);
            Button btnClear = new Button { Name = "btnClear", Text = "Clear" };
            btnClear.SetBounds(12, 135, 75, 25);
            btnClear.Click += (s, e) =>
            {
                // Each control is reset. ClearedFields stays true even if values are entered again
                // afterwards.
                cboView.SelectedIndex = -1;
                nudQuantity.Value = 0;
                cboPrinter.Text = string.Empty;
                chkDefaultPrinter.Checked = false;
                ClearedFields = true;
            };
            Button btnOK = new Button { Name = "btnOK", Text = "OK", DialogResult = DialogResult.OK };
            btnOK.SetBounds(162, 135, 75, 25);
            Button btnCancel = new Button { Text = "Cancel", DialogResult = DialogResult.Cancel };
            btnCancel.SetBounds(243, 135, 75, 25);
            Controls.AddRange(new Control[] { chkDefaultPrinter, btnClear, btnOK, btnCancel });
            AcceptButton = btnOK;
            CancelButton = btnCancel;
        }

        /// <summary>
        /// Each label sits at x 12, 3 px lower than its input at x 100, so the two line up. The
        /// rows at Top 12, 42 and 72 are spaced 30 px apart.
        /// </summary>
        private void AddRow(string Caption, Control Input, int Top)
        {
            Label label = new Label { Text = Caption };
            label.SetBounds(12, Top + 3, 85, 20);
            Input.SetBounds(100, Top, 218, 21);
            Controls.Add(label);
            Controls.Add(Input);
        }

        /// <summary>True once Clear was pressed.</summary>
        public bool ClearedFields { get; private set; }

        public List<IView> Views
        {
            set
            {
                // Clearing the items also drops any selection, so ViewID reads 0 until it is set
                // again.
                cboView.Items.Clear();
                foreach (IView view in value)
                    cboView.Items.Add(view);
            }
        }

        /// <summary>The chosen view's ID (0 when none); set, it selects the listed view of that ID.</summary>
        public int ViewID
        {
            get { return cboView.SelectedItem == null ? 0 : ((IView)cboView.SelectedItem).ID; }
            set
            {
                // If several listed views share the ID, the last one is selected. If none matches,
                // the previous selection stays.
                for (int i = 0; i < cboView.Items.Count; i++)
                    if (((IView)cboView.Items[i]).ID == value)
                        cboView.SelectedIndex = i;
            }
        }

        public string ViewName
        {
            get { return cboView.SelectedItem == null ? string.Empty : ((IView)cboView.SelectedItem).Name; }
        }

        public int QuantityToPrint
        {
            get { return (int)nudQuantity.Value; }
            // For example, 1500 becomes 999 and -2 becomes 0.
            set { nudQuantity.Value = Math.Max(nudQuantity.Minimum, Math.Min(nudQuantity.Maximum, value)); }
        }

        public string PrinterName
        {
            // This is the box's raw text, which is empty after Clear or when nothing was typed or
            // set.
            get { return cboPrinter.Text; }
            set { cboPrinter.Text = value; }
        }

        public bool DefaultPrinter
        {
            get { return chkDefaultPrinter.Checked; }
            set { chkDefaultPrinter.Checked = value; }
        }
    }
}
