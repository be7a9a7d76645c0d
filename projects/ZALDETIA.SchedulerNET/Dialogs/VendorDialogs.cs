using System;
using System.Collections.Generic;
using System.Data;
using System.Drawing;
using System.Linq;
using System.Windows.Forms;

using ZALDETIA.InventoryManager;
using ZALDETIA.SchedulerNET;

namespace ZALDETIA.VendorControl
{
    /// <summary>What saving a vendor does with its dealer vendor: nothing, a new one, or the one chosen.</summary>
    public enum DealerVendorAction
    {
        None,
        AddNewDealerVendor,
        AssociationExists
    }
}

namespace ZALDETIA.ItemMasterControl
{
    /// <summary>
    /// Edits a vendor's part at one location: its number, description, cost, lead time and order
    /// quantities, whether the vendor is the location's default, and the landed cost and discount
    /// templates it brings onto purchase orders. OK writes the edits into the vendor part.
    /// </summary>
    public class AddEditVendorPart : DialogBase
    {
        private readonly PropertyGrid pgVendorPart = new PropertyGrid();
        private readonly CheckBox chkDefault = new CheckBox();
        private readonly CheckBox chkKeepOther = new CheckBox();
        private readonly CheckedListBox clbLandedCosts = new CheckedListBox();
        private readonly CheckedListBox clbDiscounts = new CheckedListBox();
        private VendorPart m_oVendorPart;
        private VendorPart m_oEdited;
        private bool m_bOriginallyAllLocations;

        public AddEditVendorPart()
        {
            Text = "Vendor Part";
            ClientSize = new Size(520, 560);
            FormBorderStyle = FormBorderStyle.Sizable;
            pgVendorPart.Dock = DockStyle.Fill;
            pgVendorPart.ToolbarVisible = false;
            Panel bottom = new Panel();
            bottom.Dock = DockStyle.Bottom;
            bottom.Height = 190;
            chkDefault.Text = "Default vendor for this location";
            chkDefault.AutoSize = true;
            chkDefault.Location = new Point(4, 4);
            chkKeepOther.Text = "Keep the vendor part at the other locations";
            chkKeepOther.AutoSize = true;
            chkKeepOther.Location = new Point(4, 26);
            Label lblLanded = new Label();
            lblLanded.Text = "Landed cost templates:";
            lblLanded.AutoSize = true;
            lblLanded.Location = new Point(4, 50);
            clbLandedCosts.Location = new Point(4, 68);
            clbLandedCosts.Size = new Size(240, 116);
            Label lblDiscounts = new Label();
            lblDiscounts.Text = "Discount templates:";
            lblDiscounts.AutoSize = true;
            lblDiscounts.Location = new Point(256, 50);
            clbDiscounts.Location = new Point(256, 68);
            clbDiscounts.Size = new Size(240, 116);
            bottom.Controls.AddRange(new Control[] { chkDefault, chkKeepOther, lblLanded, clbLandedCosts, lblDiscounts, clbDiscounts });
            Body.Controls.Add(pgVendorPart);
            Body.Controls.Add(bottom);
        }

        public void Initialize(bool IsEditable, bool CanChangeDefault, VendorPart VendorPart, BaseDataAccess DataAccess, Icon Icon, ItemLocation ItemLocation)
        {
            this.Icon = Icon;
            m_oVendorPart = VendorPart;
            m_oEdited = VendorPart.Clone();
            m_bOriginallyAllLocations = VendorPart.ApplyToAllLocations;
            pgVendorPart.SelectedObject = m_oEdited;
            pgVendorPart.Enabled = IsEditable;
            chkDefault.Enabled = CanChangeDefault && ItemLocation != null;
            chkDefault.Checked = ItemLocation != null && ItemLocation.DefaultVendorID == VendorPart.VendorID && VendorPart.VendorID != 0;
            chkKeepOther.Enabled = m_bOriginallyAllLocations;
            SchedulerConfiguration config = DataAccess.SchedulerConfiguration;
            clbLandedCosts.Enabled = config.LandedCosts;
            clbDiscounts.Enabled = config.VendorDiscounts;
            if (config.LandedCosts)
            {
                Fill(clbLandedCosts, DataAccess.GetActiveLandedCostTemplates(false), "LandedCostTemplateID",
                    DataAccess.GetLandedCostTemplateIDsForVendorPartLocation(VendorPart.VendorID, VendorPart.ItemID, VendorPart.BranchID));
            }
            if (config.VendorDiscounts)
            {
                Fill(clbDiscounts, DataAccess.GetActiveVendorDiscountTemplates(true), "VendorDiscountTemplateID",
                    DataAccess.GetDiscountTemplateIDsForVendorPartLocation(VendorPart.VendorID, VendorPart.ItemID, VendorPart.BranchID));
            }
        }

        private static void Fill(CheckedListBox List, DataTable Templates, string IDColumn, List<int> Chosen)
        {
            foreach (DataRow row in Templates.Rows)
            {
                TemplateItem item = new TemplateItem(Convert.ToInt32(row[IDColumn]), Convert.ToString(row["Name"]));
                List.Items.Add(item, Chosen.Contains(item.ID));
            }
        }

        private class TemplateItem
        {
            public TemplateItem(int ID, string Name)
            {
                this.ID = ID;
                this.Name = Name;
            }

            public int ID { get; private set; }
            public string Name { get; private set; }

            public override string ToString()
            {
                return Name;
            }
        }

        protected override bool ValidateInput()
        {
            foreach (System.Reflection.PropertyInfo property in typeof(VendorPart).GetProperties())
            {
                if (property.CanRead && property.CanWrite)
                    property.SetValue(m_oVendorPart, property.GetValue(m_oEdited, null), null);
            }
            return true;
        }

        public bool IsDefaultForVendor
        {
            get { return chkDefault.Checked; }
        }

        /// <summary>When the part stops applying to all locations, whether it stays at the other locations.</summary>
        public bool KeepVendorPartAtOtherLocations
        {
            get { return chkKeepOther.Checked; }
        }

        public List<int> LandedCostTemplateIDs
        {
            get { return clbLandedCosts.CheckedItems.Cast<TemplateItem>().Select(i => i.ID).ToList(); }
        }

        public List<int> VendorDiscountTemplateIDs
        {
            get { return clbDiscounts.CheckedItems.Cast<TemplateItem>().Select(i => i.ID).ToList(); }
        }
    }
}
