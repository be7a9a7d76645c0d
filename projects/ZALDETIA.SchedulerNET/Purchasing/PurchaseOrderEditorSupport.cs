// Written from their callers (the purchase order editor, PurchaseOrderControlRevised): the enum display names of its status list, its vendor shipment chooser and its line validation
// messages dialog, and the Decralite image setting it reads.
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Data;
using System.Drawing;
using System.Linq;
using System.Reflection;
using System.Windows.Forms;

namespace ZALDETIA.SchedulerNET
{
    public partial class SchedulerConfiguration
    {
        /// <summary>Whether saving a unit purchase order offers to write its Decralite image files; the configuration file holds no such setting, so off.</summary>
        public bool PODecraliteImage { get; set; }
    }

    /// <summary>
    /// An enum value's display text: its Description attribute where it has one, else its name.
    /// </summary>
    [AttributeUsage(AttributeTargets.Field)]
    public class EnumDescriptionAttribute : Attribute
    {
        public EnumDescriptionAttribute(string Description)
        {
            this.Description = Description;
        }

        public string Description { get; }

        public static string ToDescriptionString(Enum Value)
        {
            return LandedCostLib.GetEnumDescription(Value);
        }

        /// <summary>The value whose display text is the one handed in.</summary>
        public static T GetValueFromDescription<T>(string Description)
        {
            foreach (Enum value in Enum.GetValues(typeof(T)))
            {
                if (ToDescriptionString(value) == Description)
                    return (T)(object)value;
            }
            throw new ArgumentException("No " + typeof(T).Name + " is shown as " + Description + ".");
        }
    }

    /// <summary>
    /// Lists the vendor's shipments not yet received; the one picked (or a new name typed) is the order's shipment.
    /// </summary>
    public class FormChooseVendorShipment : TrackingDialog
    {
        private readonly TextBox txtName = new TextBox { Dock = DockStyle.Top };
        private readonly DataGridView dgvShipments = new DataGridView
        {
            Dock = DockStyle.Fill, ReadOnly = true, AllowUserToAddRows = false, AllowUserToDeleteRows = false,
            SelectionMode = DataGridViewSelectionMode.FullRowSelect, MultiSelect = false, RowHeadersVisible = false,
            AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.Fill
        };

        public FormChooseVendorShipment() : base(string.Empty, new Panel())
        {
            Size = new Size(460, 340);
            Controls[0].Controls.Add(dgvShipments);
            Controls[0].Controls.Add(txtName);
            dgvShipments.SelectionChanged += (s, e) =>
            {
                if (dgvShipments.CurrentRow != null && dgvShipments.Columns.Contains("Name"))
                    txtName.Text = Convert.ToString(dgvShipments.CurrentRow.Cells["Name"].Value);
            };
            dgvShipments.CellDoubleClick += (s, e) => { if (e.RowIndex >= 0) DialogResult = DialogResult.OK; };
        }

        public void Initialize(string VendorShipmentName, string VendorName, DataTable Shipments, Icon Icon, Color AlternateRowColor)
        {
            Text = "Vendor Shipments - " + VendorName;
            if (Icon != null)
                this.Icon = Icon;
            dgvShipments.AlternatingRowsDefaultCellStyle.BackColor = AlternateRowColor;
            dgvShipments.DataSource = Shipments;
            txtName.Text = VendorShipmentName;
        }

        /// <summary>The shipment's name as chosen or typed.</summary>
        public string VendorShipmentName
        {
            get { return txtName.Text.Trim(); }
        }
    }

    /// <summary>
    /// Shows the line checks' warnings and errors before a save: with errors only Cancel is offered; with warnings
    /// only, OK goes on with the save.
    /// </summary>
    public class FormDisplayPurchasedPartValidationMessages : TrackingDialog
    {
        public FormDisplayPurchasedPartValidationMessages(List<string> WarningMessages, List<string> ErrorMessages, Icon Icon,
            SchedulerConfiguration Configuration, bool AllowContinue)
            : base("Purchase Order", new TextBox { Multiline = true, ReadOnly = true, ScrollBars = ScrollBars.Vertical })
        {
            if (Icon != null)
                this.Icon = Icon;
            Size = new Size(520, 360);
            Controls[0].Text = PurchaseOrderControlRevised.GetPartsLineValidationMessage(WarningMessages, ErrorMessages);
            btnOK.Enabled = AllowContinue && ErrorMessages.Count == 0;
        }
    }

    /// <summary>
    /// The special part order search: lists the special order parts not yet on an order whose work order or part
    /// matches the text typed; the rows picked are the part sequences to order.
    /// </summary>
    public class FormSearchSpecialPartOrder : TrackingDialog
    {
        private readonly BaseDataAccess m_oDA;
        private readonly TextBox txtSearch = new TextBox { Dock = DockStyle.Top };
        private readonly DataGridView dgvParts = new DataGridView
        {
            Dock = DockStyle.Fill, ReadOnly = true, AllowUserToAddRows = false, AllowUserToDeleteRows = false,
            SelectionMode = DataGridViewSelectionMode.FullRowSelect, RowHeadersVisible = false,
            AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.Fill
        };

        public FormSearchSpecialPartOrder(BaseDataAccess DataAccess) : base("Special Part Order Search", new Panel())
        {
            m_oDA = DataAccess;
            Size = new Size(640, 420);
            Button search = new Button { Text = "Search" };
            buttons.Controls.Add(search);
            Controls[0].Controls.Add(dgvParts);
            Controls[0].Controls.Add(txtSearch);
            search.Click += (s, e) => dgvParts.DataSource = m_oDA.SearchSpecialOrderParts(txtSearch.Text.Trim());
        }

        /// <summary>The part sequence IDs of the rows picked.</summary>
        public List<int> SelectedItemIDs
        {
            get
            {
                return dgvParts.SelectedRows.Cast<DataGridViewRow>()
                    .Select(r => Convert.ToInt32(((DataRowView)r.DataBoundItem)["PartSequenceID"])).ToList();
            }
        }
    }
}
