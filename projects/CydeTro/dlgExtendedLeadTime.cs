/*
 * Shows a two-choice delivery dialog: the constructor lays out a standard and an extended radio
 * button, a date picker and OK and Cancel in a two-column grid, and the caller reads Result and
 * SelectedWeekOf after it closes. Both values are read from the controls when asked, not stored.
 */
using System;
using System.Windows.Forms;

namespace CydeTro
{
    /// <summary>Asks whether an order ships at the standard lead time or at an extended one, in the week chosen.</summary>
    public class dlgExtendedLeadTime : Form
    {
        public enum ExtendedLeadTimeResult
        {
            Standard,
            Extended
        }

        /// <summary>
        /// Only the extended button is kept, because Result counts every state but this one checked
        /// as Standard; both radio buttons sit in the same panel, so checking one clears the other.
        /// </summary>
        private readonly RadioButton m_oExtended = new RadioButton { Text = "Extended delivery, week of:", AutoSize = true };
        private readonly DateTimePicker m_oWeekOf = new DateTimePicker { Format = DateTimePickerFormat.Short };

        public ExtendedLeadTimeResult Result
        {
            get { return m_oExtended.Checked ? ExtendedLeadTimeResult.Extended : ExtendedLeadTimeResult.Standard; }
        }

        /// <summary>The week chosen for the extended delivery, as a short date.</summary>
        public string SelectedWeekOf
        {
            // The date is returned whichever choice is made, since the picker is never disabled
            // for Standard.
            get { return m_oWeekOf.Value.ToShortDateString(); }
        }

        public dlgExtendedLeadTime()
        {
            FormBorderStyle = FormBorderStyle.FixedDialog;
            MaximizeBox = MinimizeBox = false;
            StartPosition = FormStartPosition.CenterParent;
            TableLayoutPanel oLayout = new TableLayoutPanel { Dock = DockStyle.Fill, ColumnCount = 2, AutoSize = true };
            oLayout.Controls.Add(new RadioButton { Text = "Standard delivery", AutoSize = true, Checked = true }, 0, 0);
            oLayout.Controls.Add(m_oExtended, 0, 1);
            oLayout.Controls.Add(m_oWeekOf, 1, 1);
            Button oOK = new Button { Text = "OK", DialogResult = DialogResult.OK };
            Button oCancel = new Button { Text = "Cancel", DialogResult = DialogResult.Cancel };
            oLayout.Controls.Add(oOK, 0, 2);
            oLayout.Controls.Add(oCancel, 1, 2);
            Controls.Add(oLayout);
            AcceptButton = oOK;
            CancelButton = oCancel;
            AutoSize = true;
            AutoSizeMode = AutoSizeMode.GrowAndShrink;
        }
    }
}
