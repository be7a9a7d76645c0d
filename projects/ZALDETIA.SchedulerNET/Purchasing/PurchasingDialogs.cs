using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Data;
using System.Drawing;
using System.Windows.Forms;
using TormeVex.Purchasing;
using ZALDETIA.ApplicationObject;

namespace ZALDETIA.SchedulerNET
{
    /// <summary>
    /// Written from its callers (the discount and landed cost controls). Lists the active templates
    /// (discount or landed cost) for the order's kind and returns the row picked with OK or a double click.
    /// </summary>
    public abstract class FormTemplateChooser : TrackingDialog
    {
        protected readonly DataGridView dgvTemplates;

        protected FormTemplateChooser(string Title) : base(Title, new DataGridView
        {
            ReadOnly = true, AllowUserToAddRows = false, AllowUserToDeleteRows = false,
            SelectionMode = DataGridViewSelectionMode.FullRowSelect, MultiSelect = false, RowHeadersVisible = false,
            AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.Fill
        })
        {
            dgvTemplates = (DataGridView)Controls[0];
            Size = new Size(520, 360);
            dgvTemplates.CellDoubleClick += (s, e) => { if (e.RowIndex >= 0) { DialogResult = DialogResult.OK; } };
            FormClosing += (s, e) => { if (DialogResult == DialogResult.OK && SelectedTemplateRow == null) e.Cancel = true; };
        }

        /// <summary>The template row picked, or null.</summary>
        public DataRow SelectedTemplateRow
        {
            get
            {
                DataRowView row = dgvTemplates.CurrentRow == null ? null : dgvTemplates.CurrentRow.DataBoundItem as DataRowView;
                return row == null ? null : row.Row;
            }
        }

        /// <summary>Shows the templates: inactive ones and those not for this kind of order (a column of the name, when the rows have it) are left out.</summary>
        protected void Show(DataTable Templates, Icon Icon, string KindColumn, bool Kind)
        {
            if (Icon != null)
                this.Icon = Icon;
            DataView view = new DataView(Templates);
            List<string> filter = new List<string>();
            if (Templates.Columns.Contains("IsActive"))
                filter.Add("IsActive = true");
            if (Templates.Columns.Contains(KindColumn))
                filter.Add(KindColumn + " = " + (Kind ? "true" : "false"));
            view.RowFilter = string.Join(" AND ", filter);
            dgvTemplates.DataSource = view;
        }
    }

    /// <summary>Written from its caller (DiscountControl).</summary>
    public class FormVendorDiscountTemplateChooser : FormTemplateChooser
    {
        public FormVendorDiscountTemplateChooser() : base("Vendor Discount Templates") { }

        /// <summary>ForNonRepair: the order is not a repair order.</summary>
        public void Initialize(BaseDataAccess DataAccess, Icon Icon, bool ForNonRepair)
        {
            Show(DataAccess.GetVendorDiscountTemplates(), Icon, "ForNonRepair", ForNonRepair);
        }
    }

    /// <summary>Written from its caller (LandedCostControl).</summary>
    public class FormLandedCostTemplateChooser : FormTemplateChooser
    {
        public FormLandedCostTemplateChooser() : base("Landed Cost Templates") { }

        public void Initialize(BaseDataAccess DataAccess, clsApplicationObject AppObject, Icon Icon, bool ForBlanket)
        {
            Show(DataAccess.GetLandedCostTemplates(), Icon, "ForBlanket", ForBlanket);
        }
    }

    /// <summary>
    /// Written from its caller (LandedCostControl). Edits a purchase order landed cost's range
    /// filters in place (name, value compared, bounds); its purchased parts group filters are kept as they are.
    /// </summary>
    public class FormLandedCostFilters : Form
    {
        private readonly DataGridView dgvFilters = new DataGridView { Dock = DockStyle.Fill, AutoGenerateColumns = false, AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.Fill };
        private List<LandedCostFilter> m_alFilters;
        private BindingList<LandedCostFilter> m_oRangeFilters;

        public FormLandedCostFilters()
        {
            Text = "Landed Cost Filters";
            Size = new Size(560, 320);
            StartPosition = FormStartPosition.CenterParent;
            dgvFilters.Columns.Add(new DataGridViewTextBoxColumn { DataPropertyName = "Name", HeaderText = "Name" });
            dgvFilters.Columns.Add(new DataGridViewComboBoxColumn { DataPropertyName = "RangeFilterMethod", HeaderText = "Range of", DataSource = Enum.GetValues(typeof(LandedCostRangeFilterMethod)), ValueType = typeof(LandedCostRangeFilterMethod) });
            dgvFilters.Columns.Add(new DataGridViewTextBoxColumn { DataPropertyName = "RangeMin", HeaderText = "Minimum" });
            dgvFilters.Columns.Add(new DataGridViewTextBoxColumn { DataPropertyName = "RangeMax", HeaderText = "Maximum" });
            Button close = new Button { Text = "OK", DialogResult = DialogResult.OK, Dock = DockStyle.Bottom };
            Controls.Add(dgvFilters);
            Controls.Add(close);
            AcceptButton = close;
            FormClosed += (s, e) => SaveFilters();
        }

        public void Initialize(BaseDataAccess DataAccess, clsApplicationObject AppObject, Icon Icon, List<LandedCostFilter> Filters)
        {
            if (Icon != null)
                this.Icon = Icon;
            m_alFilters = Filters;
            m_oRangeFilters = new BindingList<LandedCostFilter>(Filters.FindAll(f => f.FilterType == LandedCostFilterType.Range)) { AllowNew = true };
            m_oRangeFilters.AddingNew += (s, e) => e.NewObject = new LandedCostFilter { FilterType = LandedCostFilterType.Range };
            dgvFilters.DataSource = m_oRangeFilters;
        }

        /// <summary>The cost's filters become its other filters and the range filters as edited.</summary>
        private void SaveFilters()
        {
            if (m_alFilters == null)
                return;
            m_alFilters.RemoveAll(f => f.FilterType == LandedCostFilterType.Range);
            m_alFilters.AddRange(m_oRangeFilters);
        }
    }

    /// <summary>
    /// Written from its caller (PurchasingClassLibrary.CreatePurchaseOrderIntegrationFile). Shows
    /// the purchase order's integration file name, which the user may change, before the file is written.
    /// </summary>
    public class FormIntegrationDialog : TrackingDialog
    {
        private readonly TextBox txtFileName = new TextBox { Dock = DockStyle.Top };
        private readonly Label lblPurchaseOrder = new Label { Dock = DockStyle.Top, Height = 24 };

        public FormIntegrationDialog() : base("Vendor Integration File", new Panel())
        {
            Size = new Size(460, 140);
            Controls[0].Controls.Add(txtFileName);
            Controls[0].Controls.Add(lblPurchaseOrder);
        }

        public void Initialize(string PurchaseOrderNumber, string FileName)
        {
            lblPurchaseOrder.Text = "Purchase order " + PurchaseOrderNumber + ": file to write";
            txtFileName.Text = FileName;
        }

        public string FileName
        {
            get { return txtFileName.Text; }
        }
    }
}
