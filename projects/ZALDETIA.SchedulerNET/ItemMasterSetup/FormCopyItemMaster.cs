// Written from its caller (SetupItemMaster, the tab strip's Copy command).
using System;
using System.Windows.Forms;
using TormeVex;
using ZALDETIA.SchedulerNET;

namespace ZALDETIA.ItemMasterControl
{
    /// <summary>
    /// Asks for the copy's part number and whether its locations are copied too; a number that is
    /// empty, the original's or another item's is refused.
    /// </summary>
    public class FormCopyItemMaster : Form
    {
        public string newPartNumber = string.Empty;
        public bool isOK;

        private readonly BaseDataAccess m_oDA;
        private readonly string m_sOriginalCode;
        private readonly TextBox txtPartNumber = new TextBox { Left = 12, Top = 30, Width = 260 };
        private readonly CheckBox chkCopyLocation = new CheckBox { Left = 12, Top = 60, Width = 260, Text = "Copy locations" };

        public FormCopyItemMaster(BaseDataAccess dataAccess, string originalCode)
        {
            m_oDA = dataAccess;
            m_sOriginalCode = originalCode;
            Text = "Copy Item Master " + originalCode;
            FormBorderStyle = FormBorderStyle.FixedDialog;
            StartPosition = FormStartPosition.CenterParent;
            ClientSize = new System.Drawing.Size(284, 126);
            Button btnOK = new Button { Left = 116, Top = 92, Text = "OK" };
            Button btnCancel = new Button { Left = 197, Top = 92, Text = "Cancel", DialogResult = DialogResult.Cancel };
            btnOK.Click += (s, e) => Accept(txtPartNumber.Text);
            Controls.AddRange(new Control[] { new Label { Left = 12, Top = 10, Width = 260, Height = 15, Text = "New part number" }, txtPartNumber, chkCopyLocation, btnOK, btnCancel });
            AcceptButton = btnOK;
            CancelButton = btnCancel;
        }

        public bool CopyLocation
        {
            get { return chkCopyLocation.Checked; }
            set { chkCopyLocation.Checked = value; }
        }

        /// <summary>Takes the number and closes with OK, or says why it is refused and stays open.</summary>
        public bool Accept(string partNumber)
        {
            partNumber = partNumber.Trim();
            string error = null;
            if (partNumber.Length == 0)
                error = "Please enter the new part number.";
            else if (string.Equals(partNumber, m_sOriginalCode, StringComparison.OrdinalIgnoreCase) || m_oDA.GetInventoryItemIDByCode(partNumber) != 0)
                error = "Part number " + partNumber + " already exists.";
            if (error != null)
            {
                ZALDETIABox.Show(error, "Copy Item Master", MessageBoxButtons.OK);
                return false;
            }
            newPartNumber = partNumber;
            isOK = true;
            DialogResult = DialogResult.OK;
            return true;
        }
    }
}
