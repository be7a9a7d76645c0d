using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Data;
using System.Data.SqlClient;
using System.Drawing;
using System.Linq;
using System.Windows.Forms;

using ZALDETIA.ApplicationObject;

namespace ZALDETIA.SchedulerNET
{
    /// <summary>Chooses the vendor shipment a purchase order travels on, or names a new one.</summary>
    public class FormChooseVendorShipment : ChooserDialog
    {
        private readonly TextBox txtName = new TextBox();

        public FormChooseVendorShipment()
        {
            Text = "Vendor Shipment";
            Panel top = new Panel();
            top.Dock = DockStyle.Top;
            top.Height = 32;
            Label label = new Label();
            label.Text = "Shipment:";
            label.AutoSize = true;
            label.Location = new Point(4, 8);
            txtName.Location = new Point(80, 4);
            txtName.Width = 300;
            top.Controls.Add(label);
            top.Controls.Add(txtName);
            Body.Controls.Add(top);
            Grid.SelectionChanged += delegate
            {
                DataRow row = ChosenItems.FirstOrDefault() as DataRow;
                if (row != null && row.Table.Columns.Contains("Name"))
                    txtName.Text = Convert.ToString(row["Name"]);
            };
        }

        /// <summary>The shipments of the vendor not yet received are offered; the current name is kept until another is chosen.</summary>
        public void Initialize(string CurrentShipmentName, string VendorName, DataTable Shipments, Icon Icon, Color AlternateRowColor)
        {
            this.Icon = Icon;
            Text = "Vendor Shipments for " + VendorName;
            Grid.AlternatingRowsDefaultCellStyle.BackColor = AlternateRowColor;
            Show(Shipments, "VendorShipmentID", "VendorID");
            Grid.ClearSelection();
            txtName.Text = CurrentShipmentName;
        }

        public string VendorShipmentName
        {
            get { return txtName.Text.Trim(); }
        }

        protected override bool ValidateInput()
        {
            return true;
        }
    }

    /// <summary>Confirms the file a purchase order's integration file is written to.</summary>
    public class FormIntegrationDialog : DialogBase
    {
        private readonly TextBox txtFileName = new TextBox();
        private readonly Button btnBrowse = new Button();

        public FormIntegrationDialog()
        {
            Text = "Vendor Integration File";
            ClientSize = new Size(460, 110);
            AddRow("File:", txtFileName, 0).Width = 260;
            btnBrowse.Text = "...";
            btnBrowse.Width = 30;
            btnBrowse.Location = new Point(395, 9);
            btnBrowse.Click += delegate
            {
                using (SaveFileDialog dialog = new SaveFileDialog())
                {
                    dialog.FileName = txtFileName.Text;
                    if (dialog.ShowDialog(this) == DialogResult.OK)
                        txtFileName.Text = dialog.FileName;
                }
            };
            Body.Controls.Add(btnBrowse);
        }

        public void Initialize(string PurchaseOrderNumber, string FileName)
        {
            Text = "Vendor Integration File for Purchase Order " + PurchaseOrderNumber;
            txtFileName.Text = FileName;
        }

        public string FileName
        {
            get { return txtFileName.Text.Trim(); }
        }

        protected override bool ValidateInput()
        {
            return FileName.Length > 0;
        }
    }

    /// <summary>Chooses one active landed cost template to add to a purchase order.</summary>
    public class FormLandedCostTemplateChooser : ChooserDialog
    {
        public void Initialize(BaseDataAccess DataAccess, clsApplicationObject AppObject, Icon Icon, bool IsBlanketOrder)
        {
            this.Icon = Icon;
            Text = "Landed Cost Templates";
            Grid.AlternatingRowsDefaultCellStyle.BackColor = DataAccess.SchedulerConfiguration.AlternateRowColor;
            Show(DataAccess.GetActiveLandedCostTemplates(IsBlanketOrder), "LandedCostTemplateID", "Status", "Verified");
        }

        public DataRow SelectedTemplateRow
        {
            get { return ChosenItems.FirstOrDefault() as DataRow; }
        }
    }

    /// <summary>Chooses one active vendor discount template to add to a purchase order.</summary>
    public class FormVendorDiscountTemplateChooser : ChooserDialog
    {
        public void Initialize(BaseDataAccess DataAccess, Icon Icon, bool NotRepairOrder)
        {
            this.Icon = Icon;
            Text = "Vendor Discount Templates";
            Grid.AlternatingRowsDefaultCellStyle.BackColor = DataAccess.SchedulerConfiguration.AlternateRowColor;
            Show(DataAccess.GetActiveVendorDiscountTemplates(NotRepairOrder), "VendorDiscountTemplateID", "Status");
        }

        public DataRow SelectedTemplateRow
        {
            get { return ChosenItems.FirstOrDefault() as DataRow; }
        }
    }

    /// <summary>Finds the special order parts still to be purchased and hands back the part sequences chosen.</summary>
    public class FormSearchSpecialPartOrder : ChooserDialog
    {
        private readonly BaseDataAccess m_oDA;
        private readonly TextBox txtSearch = new TextBox();

        public FormSearchSpecialPartOrder(BaseDataAccess DataAccess)
        {
            m_oDA = DataAccess;
            Text = "Special Part Orders";
            Grid.MultiSelect = true;
            Panel top = new Panel();
            top.Dock = DockStyle.Top;
            top.Height = 32;
            Label label = new Label();
            label.Text = "Part / work order:";
            label.AutoSize = true;
            label.Location = new Point(4, 8);
            txtSearch.Location = new Point(120, 4);
            txtSearch.Width = 220;
            Button btnSearch = new Button();
            btnSearch.Text = "Search";
            btnSearch.Location = new Point(350, 3);
            btnSearch.Click += delegate { Search(); };
            top.Controls.Add(label);
            top.Controls.Add(txtSearch);
            top.Controls.Add(btnSearch);
            Body.Controls.Add(top);
            Load += delegate { Search(); };
        }

        private void Search()
        {
            Show(m_oDA.GetSpecialPartOrdersToPurchase(txtSearch.Text.Trim()), "PartSequenceID");
        }

        public List<int> SelectedItemIDs
        {
            get { return ChosenItems.OfType<DataRow>().Select(r => Convert.ToInt32(r["PartSequenceID"])).ToList(); }
        }
    }

    /// <summary>Edits the filters of one landed cost of a purchase order; OK writes them back to its list.</summary>
    public class FormLandedCostFilters : DialogBase
    {
        private readonly DataGridView Grid = new DataGridView();
        private List<LandedCostFilter> m_lFilters;
        private BindingList<LandedCostFilter> m_blFilters;

        public FormLandedCostFilters()
        {
            Text = "Landed Cost Filters";
            ClientSize = new Size(640, 300);
            FormBorderStyle = FormBorderStyle.Sizable;
            Grid.Dock = DockStyle.Fill;
            Grid.AutoGenerateColumns = false;
            Grid.AllowUserToAddRows = true;
            AddColumn(new DataGridViewTextBoxColumn(), "Name", "Name");
            AddEnumColumn<LandedCostFilterType>("FilterType", "Type");
            AddEnumColumn<LandedCostItemFilterType>("ItemFilterType", "Item Filter");
            AddColumn(new DataGridViewTextBoxColumn(), "ItemFilterValue", "Value");
            AddEnumColumn<LandedCostRangeFilterMethod>("RangeFilterMethod", "Range Of");
            AddColumn(new DataGridViewTextBoxColumn(), "RangeMin", "Min");
            AddColumn(new DataGridViewTextBoxColumn(), "RangeMax", "Max");
            Body.Controls.Add(Grid);
        }

        private void AddColumn(DataGridViewColumn Column, string Property, string Header)
        {
            Column.DataPropertyName = Property;
            Column.HeaderText = Header;
            Column.Name = Property;
            Grid.Columns.Add(Column);
        }

        private void AddEnumColumn<T>(string Property, string Header)
        {
            DataGridViewComboBoxColumn column = new DataGridViewComboBoxColumn();
            column.DataSource = Enum.GetValues(typeof(T));
            column.ValueType = typeof(T);
            AddColumn(column, Property, Header);
        }

        public void Initialize(BaseDataAccess DataAccess, clsApplicationObject AppObject, Icon Icon, List<LandedCostFilter> Filters)
        {
            this.Icon = Icon;
            m_lFilters = Filters;
            m_blFilters = new BindingList<LandedCostFilter>(Filters.ToList());
            Grid.DataSource = m_blFilters;
        }

        protected override bool ValidateInput()
        {
            Grid.EndEdit();
            m_lFilters.Clear();
            m_lFilters.AddRange(m_blFilters);
            return true;
        }
    }

    /// <summary>Edits the filters of a vendor discount template, saved to its filter table on OK.</summary>
    public class FormVendorDiscountTemplateFilters : DialogBase
    {
        private readonly DataGridView Grid = new DataGridView();
        private SqlDataAdapter m_oAdapter;
        private DataTable m_dtFilters;
        private int m_iTemplateID;

        public FormVendorDiscountTemplateFilters()
        {
            Text = "Vendor Discount Template Filters";
            ClientSize = new Size(640, 300);
            FormBorderStyle = FormBorderStyle.Sizable;
            Grid.Dock = DockStyle.Fill;
            Body.Controls.Add(Grid);
        }

        public void Initialize(BaseDataAccess DataAccess, Icon Icon, int TemplateID)
        {
            this.Icon = Icon;
            m_iTemplateID = TemplateID;
            SqlCommand command = new SqlCommand("SELECT * FROM VendorDiscountTemplateFilters WHERE VendorDiscountTemplateID = @TemplateID",
                new SqlConnection(DataAccess.SchedulerConfiguration.FENMEROConnectionString));
            command.Parameters.AddWithValue("@TemplateID", TemplateID);
            m_oAdapter = new SqlDataAdapter(command);
            SqlCommandBuilder builder = new SqlCommandBuilder(m_oAdapter);
            m_oAdapter.InsertCommand = builder.GetInsertCommand();
            m_oAdapter.UpdateCommand = builder.GetUpdateCommand();
            m_oAdapter.DeleteCommand = builder.GetDeleteCommand();
            m_dtFilters = new DataTable("VendorDiscountTemplateFilters");
            m_oAdapter.Fill(m_dtFilters);
            m_dtFilters.Columns["VendorDiscountTemplateID"].DefaultValue = TemplateID;
            Grid.DataSource = m_dtFilters;
            foreach (string hidden in new[] { "VendorDiscountTemplateFilterID", "VendorDiscountTemplateID" })
            {
                if (Grid.Columns.Contains(hidden))
                    Grid.Columns[hidden].Visible = false;
            }
        }

        protected override bool ValidateInput()
        {
            Grid.EndEdit();
            m_oAdapter.Update(m_dtFilters);
            return true;
        }
    }
}
