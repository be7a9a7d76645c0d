/*
 * Shows a small fixed dialog with a drop-down of the packaging types returned by
 * DataAccess.GetPackagingTypes. The constructor builds the controls and binds that table to the
 * combo, and the caller then reads the chosen row's ID, weight and name through the public
 * properties. Each of those properties reads the combo's current item through Selected.
 */
using System;
using System.Data;
using System.Drawing;
using System.Windows.Forms;
using TormeVex;
using ZALDETIA.ApplicationObject;

namespace ZALDETIA.SchedulerNET.ShippingRevised
{
    /// <summary>
    /// The shipment editor's "Packaging Type" dialog, written from its callers: the packaging types set up (name and one unit's weight),
    /// one picked. With none set up it says so and stands cancelled before it is shown.
    /// </summary>
    public class PackagingType : Form
    {
        private readonly ComboBox cbxPackaging = new ComboBox { Name = "cbxPackaging", DropDownStyle = ComboBoxStyle.DropDownList, Location = new Point(12, 12), Width = 220 };
        private readonly Button btnOK = new Button { Name = "btnOK", Text = "OK", DialogResult = DialogResult.OK, Location = new Point(76, 45) };
        private readonly Button btnCancel = new Button { Name = "btnCancel", Text = "Cancel", DialogResult = DialogResult.Cancel, Location = new Point(157, 45) };

        public PackagingType(clsApplicationObject AppObject, BaseDataAccess DataAccess)
        {
            Text = "Packaging Type";
            ClientSize = new Size(245, 80);
            FormBorderStyle = FormBorderStyle.FixedDialog;
            StartPosition = FormStartPosition.CenterParent;
            Controls.AddRange(new Control[] { cbxPackaging, btnOK, btnCancel });
            AcceptButton = btnOK;
            CancelButton = btnCancel;
            // The table must have PackagingID, Name and Weight columns, because the binding and
            // the properties below read those names.
            DataTable types = DataAccess.GetPackagingTypes();
            // With no rows the combo is never bound. The message shows during construction, and
            // the Cancel result is in place before any ShowDialog call.
            if (types.Rows.Count == 0)
            {
                ZALDETIABox.Show("No packaging types are set up.", "Packaging Type");
                DialogResult = DialogResult.Cancel;
                return;
            }
            cbxPackaging.DataSource = types;
            cbxPackaging.DisplayMember = "Name";
            cbxPackaging.ValueMember = "PackagingID";
        }

        /// <summary>
        /// A combo bound to a DataTable lists DataRowView items, so the cast gives the selected
        /// row.
        /// </summary>
        private DataRowView Selected
        {
            get { return (DataRowView)cbxPackaging.SelectedItem; }
        }

        public int PackagingID
        {
            get { return Convert.ToInt32(Selected["PackagingID"]); }
        }

        public double Weight
        {
            // Convert accepts any numeric column type. For example, a stored decimal 2.5 becomes
            // the double 2.5.
            get { return Convert.ToDouble(Selected["Weight"]); }
        }

        public string PackagingName
        {
            get { return Convert.ToString(Selected["Name"]); }
        }
    }
}
