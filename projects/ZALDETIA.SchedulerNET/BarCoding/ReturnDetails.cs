using System;
using System.Drawing;
using System.IO;
using System.Windows.Forms;
using TormeVex.Scheduling;

namespace ZALDETIA.SchedulerNET.BarCoding
{
    /// <summary>
    /// The receive returns scan's details (written from its callers): the scanned return's work order and
    /// picture, the location it is received to (kept as the scan's preference; fixed when the user
    /// may not change it), the reason it came back and a comment, written back to its ReturnedUnit.
    /// </summary>
    public class ReturnDetails : UserControl
    {
        private readonly Label lblWorkOrder = new Label { Name = "lblWorkOrder", Left = 8, Top = 8, Width = 420, Height = 40 };
        private readonly PictureBox pctImage = new PictureBox { Left = 440, Top = 8, Size = new Size(160, 160), SizeMode = PictureBoxSizeMode.Zoom };
        private readonly ComboBox cboLocation = new ComboBox { Name = "cboLocation", Left = 90, Top = 56, Width = 200, DropDownStyle = ComboBoxStyle.DropDownList };
        private readonly TextBox txtReason = new TextBox { Name = "txtReason", Left = 90, Top = 86, Width = 330 };
        private readonly TextBox txtComment = new TextBox { Name = "txtComment", Left = 90, Top = 116, Width = 330, Height = 60, Multiline = true };
        private BaseDataAccess m_oDataAccess;
        private ScanPreferencesEnum m_ePreferences;

        public ReturnDetails()
        {
            Controls.AddRange(new Control[] { lblWorkOrder, pctImage, cboLocation, txtReason, txtComment,
                new Label { Text = "Location:", Left = 8, Top = 59, Width = 80 }, new Label { Text = "Reason:", Left = 8, Top = 89, Width = 80 },
                new Label { Text = "Comment:", Left = 8, Top = 119, Width = 80 } });
        }

        /// <summary>Lists the locations and chooses the one kept in the scan's preferences.</summary>
        public void Initialize(BaseDataAccess DataAccess, ScanPreferencesEnum Preferences, bool DisableLocation)
        {
            m_oDataAccess = DataAccess;
            m_ePreferences = Preferences;
            foreach (ZALDETIA.InventoryManager.Branch branch in DataAccess.GetAllLocation(false, LocationType.Location))
                cboLocation.Items.Add(branch.BranchName);
            ScanPreferences saved = DataAccess.LoadPreferencesScanning(Preferences)["Location"];
            if (saved != null)
                cboLocation.SelectedIndex = cboLocation.FindStringExact(saved.Value);
            cboLocation.Enabled = !DisableLocation;
        }

        public void ClearData()
        {
            lblWorkOrder.Text = string.Empty;
            lblWorkOrder.ForeColor = SystemColors.ControlText;
            txtReason.Clear();
            txtComment.Clear();
            pctImage.Image = null;
        }

        /// <summary>Shows the work order and, when it has one, its return's reason and comment.</summary>
        public void SetData(WorkOrder Order, ReturnedUnit Unit)
        {
            ClearData();
            lblWorkOrder.Text = "Work Order #" + Order.WorkOrderNumber + "\r\n" + Order.Description;
            if (Unit != null)
            {
                txtReason.Text = Unit.Reason;
                txtComment.Text = Unit.Comment;
            }
            string image = Order.LineItemImage;
            if (!string.IsNullOrEmpty(image))
                pctImage.Image = new Bitmap(new MemoryStream(Convert.FromBase64String(image)));
        }

        /// <summary>Marks the shown work order after a refused scan.</summary>
        public void SetError()
        {
            lblWorkOrder.ForeColor = Color.Red;
        }

        public bool ValidateData(out string Message)
        {
            Message = cboLocation.SelectedIndex < 0 ? "Please choose the location the return is received to."
                : txtReason.Text.Trim().Length == 0 ? "Please enter why the unit was returned." : string.Empty;
            return Message.Length == 0;
        }

        /// <summary>Writes the reason, comment and today's date to the unit; the chosen location, kept for the next scan.</summary>
        public void UpdateReturnUnit(ReturnedUnit Unit, out string LocationCode)
        {
            Unit.Reason = txtReason.Text.Trim();
            Unit.Comment = txtComment.Text.Trim();
            Unit.ReceivedDate = DateTime.Today;
            LocationCode = Convert.ToString(cboLocation.SelectedItem);
            ScanPreferencesList preferences = new ScanPreferencesList { ScanPreferencesEnum = m_ePreferences };
            preferences.Add(new ScanPreferences { Name = "Location", Value = LocationCode });
            m_oDataAccess.SavePreferencesScanning(preferences);
        }
    }
}
