/*
 * Shows and edits a purchase order's landed costs in a grid, optionally limited to one purchased
 * parts group. Initialize stores the data access, application object, order, icon and group,
 * builds the grid's columns and applies read-only security, and it must run before any other
 * public call. The toolbar buttons, SetShipmentLandedCosts and some grid events end by calling
 * RefreshGrid. RefreshGrid recalculates the costs, rebinds the grid, reapplies per-row read-only
 * state, visibility and colours, and raises LandedCostEdited. The grid event handlers share
 * m_sValueOnEnter and m_CurrentlyRefreshing, which let them tell user edits apart from changes
 * made while the grid is being repopulated.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Data;
using System.Drawing;
using System.Windows.Forms;
using System.ComponentModel;
using System.Reflection;
using System.Linq;

using ZALDETIA.ApplicationObject;
using TormeVex;
using TormeVex.Purchasing;
using ZALDETIA.SchedulerNET;

namespace ZALDETIA.SchedulerNET
{
    public partial class LandedCostControl : UserControl
    {
        /// <summary>
        /// Signature of LandedCostEdited. It takes no arguments, so handlers must read any new
        /// values from the order or the control themselves.
        /// </summary>
        public delegate void LandedCostEditedHandler();

        /// <summary>
        /// These attributes place the event under Action, with this text, in the Windows Forms
        /// designer's property window.
        /// </summary>
        [Category("Action")]
        [Description("Fires when a Landed Cost has been edited")]
        public event LandedCostEditedHandler LandedCostEdited;

        /// <summary>
        /// Raises LandedCostEdited only when a handler is attached. PopulateLandedCostGrid calls
        /// this at the end of every population, so subscribers also hear about plain refreshes in
        /// which no value changed.
        /// </summary>
        protected virtual void OnLandedCostEdited()
        {
            if (LandedCostEdited != null)
                LandedCostEdited();
        }

        /// <summary>
        /// Set by Initialize and also the source of m_oConfig, so Initialize throws if it is given
        /// null.
        /// </summary>
        private BaseDataAccess m_oDataAccess;
        /// <summary>
        /// Supplies the current user for the read-only security check and is passed to the filter
        /// and template dialogs.
        /// </summary>
        private clsApplicationObject m_oAppObject;
        /// <summary>
        /// Supplies the alternate row colour used on each population.
        /// </summary>
        private SchedulerConfiguration m_oConfig;
        /// <summary>
        /// Text of a Rate, RateType, CostType or Order cell's value, taken when an editable one is
        /// entered. CellEndEdit compares against it to decide whether to mark the row as changed,
        /// then clears it.
        /// </summary>
        private string m_sValueOnEnter = "";
        /// <summary>
        /// Default row style in the window colour. When a parts group is set, its back colour also
        /// goes on the first, third and later odd-numbered visible rows.
        /// </summary>
        private DataGridViewCellStyle m_dataGridViewCellStyle1 = new DataGridViewCellStyle();
        /// <summary>
        /// Alternate row style in the configured colour. When a parts group is set, it also goes on
        /// the second, fourth and later even-numbered visible rows.
        /// </summary>
        private DataGridViewCellStyle m_dataGridViewCellStyle2 = new DataGridViewCellStyle();
        private PurchaseOrder m_oPurchaseOrder;
        /// <summary>
        /// Passed on to the filter and template chooser dialogs.
        /// </summary>
        private Icon m_oIcon;
        /// <summary>
        /// Optional group. When it is null, the grid shows every cost of the order with its full
        /// calculated cost. Otherwise, costs that do not apply to the group are hidden and Total
        /// Cost shows the group's share.
        /// </summary>
        private PurchasedPartsGroup m_oPurchasedPartsGroup;
        /// <summary>
        /// True only while RefreshGrid repopulates, so CellEndEdit and CellLeave ignore the events
        /// that rebinding raises.
        /// </summary>
        private bool m_CurrentlyRefreshing;
        /// <summary>
        /// The list last passed to SetShipmentLandedCosts, kept by reference. Its template IDs tell
        /// the next call which of the order's costs came from the previous shipment set.
        /// </summary>
        private List<LandedCost> m_alCurrentLandedCostsForShipment = new List<LandedCost>();

        /// <summary>
        /// Columns are not built here; Initialize must be called before the grid is populated.
        /// </summary>
        public LandedCostControl()
        {
            InitializeComponent();
        }

        /// <summary>
        /// Replacing the order does not rebind the grid; the next RefreshGrid or
        /// SetShipmentLandedCosts call works on the new order.
        /// </summary>
        public PurchaseOrder CurrentPurchaseOrder
        {
            get { return m_oPurchaseOrder; }
            set { m_oPurchaseOrder = value; }
        }

        /// <summary>
        /// Must run once before any other call. SetupLandedCostDGVColumns adds its columns every
        /// time it runs, so calling Initialize again would add them a second time.
        /// </summary>
        public void Initialize(BaseDataAccess dataAccess, clsApplicationObject appObject, PurchaseOrder oPurchaseOrder, Icon oIcon, PurchasedPartsGroup oPurchasedPartsGroup)
        {
            m_oDataAccess = dataAccess;
            m_oAppObject = appObject;
            m_oConfig = m_oDataAccess.SchedulerConfiguration;
            m_oPurchaseOrder = oPurchaseOrder;
            m_oIcon = oIcon;
            m_oPurchasedPartsGroup = oPurchasedPartsGroup;

            // Turned off before the columns are added, so binding fills only the named columns
            // below rather than generating one column per LandedCost property.
            dgvLandedCosts.AutoGenerateColumns = false;
            SetupLandedCostDGVColumns();
            // Runs after the columns exist, because read-only security marks every grid column
            // read-only.
            SetReadOnlyControls();
        }

        /// <summary>
        /// Replaces the order's shipment-derived costs. Any order cost whose template ID matches a
        /// cost in the previous shipment list or in NewLandedCosts is removed, then every new cost
        /// is appended. Example: previous list template {4}, new list {5}, order costs {1, 4, 5}.
        /// Costs 4 and 5 are removed and the new 5 is added, giving {1, new 5}. A cost added by
        /// hand with a matching template ID is replaced as well.
        /// </summary>
        public void SetShipmentLandedCosts(List<LandedCost> NewLandedCosts)
        {
            List<LandedCost> removalList = new List<LandedCost>();
            // Copies the previous list so that AddRange below does not grow
            // m_alCurrentLandedCostsForShipment itself.
            List<LandedCost> purchaseOrdersLandedCostsToSearch = new List<LandedCost>(m_alCurrentLandedCostsForShipment);
            purchaseOrdersLandedCostsToSearch.AddRange(NewLandedCosts);

            foreach (LandedCost lcPO in m_oPurchaseOrder.LandedCosts)
            {
                foreach (LandedCost lcShipment in purchaseOrdersLandedCostsToSearch)
                {
                    if(lcPO.LandedCostTemplateID == lcShipment.LandedCostTemplateID)
                    {
                        removalList.Add(lcPO);
                    }
                }
            }
            
            // Removal runs after the scan so the order's collection does not change while the
            // nested foreach is still walking it.
            foreach(LandedCost lc in removalList)
            {
                m_oPurchaseOrder.LandedCosts.Remove(lc);
            }

            foreach (LandedCost lc in NewLandedCosts)
            {
                m_oPurchaseOrder.LandedCosts.Add(lc);
            }

            // Stores the caller's list itself, so any later change the caller makes to it affects
            // the next call's search.
            m_alCurrentLandedCostsForShipment = NewLandedCosts;
            RefreshGrid();
        }

        /// <summary>
        /// Wraps population in m_CurrentlyRefreshing. Handlers fired by rebinding and by
        /// programmatic cell writes then skip change highlighting and the deferred refresh in
        /// CellLeave.
        /// </summary>
        public void RefreshGrid()
        {
            m_CurrentlyRefreshing = true;
            PopulateLandedCostGrid();
            m_CurrentlyRefreshing = false;
        }
       
        /// <summary>
        /// Recalculates the order's landed costs and rebinds the grid to them. It then walks every
        /// row to reapply read-only state, hide costs that do not apply to the group, alternate
        /// colours and write the group's share into Total Cost. Shipment totals, part instruction
        /// warnings and LandedCostEdited follow. Public, but normally reached through RefreshGrid,
        /// which sets the refreshing flag.
        /// </summary>
        public void PopulateLandedCostGrid()
        {
            // Moving the current cell onto the read-only Total Cost column ends any edit in
            // progress. This commits the edited value to the bound LandedCost before the costs are
            // recalculated.
            if (dgvLandedCosts.CurrentRow != null)
                dgvLandedCosts.CurrentCell = dgvLandedCosts[dgvLandedCosts.Columns["TotalCost"].Index, dgvLandedCosts.CurrentRow.Index];

            // Runs before binding so the CalculatedCost and DistributedCosts values read below are
            // current.
            m_oPurchaseOrder.CalculateLandedCosts();

            // A new BindingSource makes the grid rebuild its rows, which drops per-row read-only
            // flags, colours and visibility; the loop below reapplies them.
            BindingSource landingCostBindingSource = new BindingSource();
            landingCostBindingSource.DataSource = m_oPurchaseOrder.LandedCosts;
            dgvLandedCosts.DataSource = landingCostBindingSource;

            // No cell is current while the loop changes read-only flags and writes values.
            dgvLandedCosts.CurrentCell = null;

            m_dataGridViewCellStyle1.BackColor = SystemColors.Window;
            m_dataGridViewCellStyle2.BackColor = m_oConfig.AlternateRowColor;
            dgvLandedCosts.DefaultCellStyle = m_dataGridViewCellStyle1;
            dgvLandedCosts.AlternatingRowsDefaultCellStyle = m_dataGridViewCellStyle2;

            // Colour is tracked by visible position, not by row index.
            // AlternatingRowsDefaultCellStyle alternates by index, so once rows are hidden it
            // could put two rows of the same colour next to each other. Example: with rows 0, 1
            // and 2 and row 1 hidden, row 0 gets the window colour and row 2 the alternate colour.
            bool useBackColor1 = false;

            foreach (DataGridViewRow dr in dgvLandedCosts.Rows)
            {
                // An unchecked Override makes the row read-only, apart from the cells
                // ToggleReadOnly reopens.
                ToggleReadOnly(dr, !(bool)dr.Cells["Override"].Value);
                // With a group, costs that do not apply to it are hidden. The last argument tells
                // LandedCostApplies whether the group is a blanket one.
                if (m_oPurchasedPartsGroup != null && !m_oPurchasedPartsGroup.LandedCostApplies((LandedCost)dr.DataBoundItem, m_oPurchasedPartsGroup.Type == PurchaseOrderType.Blanket))
                {
                    dgvLandedCosts.Rows[dr.Index].Visible = false;
                }
                else if( m_oPurchasedPartsGroup != null )
                {
                    if (useBackColor1)
                        dr.DefaultCellStyle.BackColor = m_dataGridViewCellStyle2.BackColor;
                    else
                        dr.DefaultCellStyle.BackColor = m_dataGridViewCellStyle1.BackColor;

                    useBackColor1 = !useBackColor1;
                    LandedCost lc = (LandedCost)dr.DataBoundItem;

                    // The Total Cost cell shows the group's share rather than the whole calculated
                    // cost. The first DistributedCosts entry whose group is identical to this
                    // control's group supplies the value. Example: shares {A: 12.50, B: 7.50} with
                    // this control on group B show 7.50. If no entry matches, the calculated cost
                    // stays.
                    if (lc.DistributionMethod != LandedCostDistributionMethod.NoneAcrossShipment)
                    {
                        foreach (KeyValuePair<PurchasedPartsGroup, decimal> distributedCost in lc.DistributedCosts)
                        {
                            PurchasedPartsGroup distributedPPG = distributedCost.Key;
                            if (PurchaseLib.PurchasedPartGroupsAreIdentical(m_oPurchasedPartsGroup, distributedPPG,
                                                                            m_oPurchasedPartsGroup.Type == PurchaseOrderType.Blanket))
                            {
                                dr.Cells["TotalCost"].Value = distributedCost.Value;
                                break;
                            }
                        }
                    }
                    else
                    {
                        // Costs using the NoneAcrossShipment method show a zero share in a group's
                        // view.
                        dr.Cells["TotalCost"].Value = Convert.ToDecimal(0);
                    }
                }
            }
            // Shipment totals are recalculated only when the order has a vendor shipment name.
            if (m_oPurchaseOrder.VendorShipmentName != string.Empty)
            {
                RefreshTotalShipmentLandedCosts();
            }
            // Runs after colouring, so the warning colour overrides the alternating colours.
            SetPartInstructionWarning();
            OnLandedCostEdited();
        }

        /// <summary>
        /// Passes the order, true and the data access to
        /// PurchasingClassLibrary.CalculateTotalShipmentLandedCostsForPurchaseOrder. The grid is
        /// not rebound here.
        /// </summary>
        public void RefreshTotalShipmentLandedCosts()
        {
            PurchasingClassLibrary.CalculateTotalShipmentLandedCostsForPurchaseOrder(m_oPurchaseOrder, true, m_oDataAccess);
        }

        /// <summary>
        /// Returns false after showing one error for the first cost that has a part instruction
        /// rate type or distribution method with an empty instruction. An order with no costs, or
        /// with none of these, is valid. Nothing on the grid changes.
        /// </summary>
        public bool ValidData()
        {
            bool isValid = true;
            foreach (LandedCost lc in m_oPurchaseOrder.LandedCosts)
            { 
                if((lc.RateType == LandedCostRateType.PartInstruction && lc.PartInstructionForRateType == string.Empty)
                    || (lc.DistributionMethod == LandedCostDistributionMethod.PartInstruction && lc.PartInstructionForDistribution == string.Empty))
                {
                    MessageBox.Show("All landed costs with a part instruction rate type or distribution method must have a part instruction set.",
                        "No Part Instruction Set", MessageBoxButtons.OK, MessageBoxIcon.Error);
                    isValid = false;
                    break;
                }
            }
            return isValid;
        }
        
        #region Landed Cost Grid Functions

        /// <summary>
        /// Builds every column in display order. Their Name values are the keys the rest of the
        /// control looks up, so renaming one means updating every lookup. Widths are given for 96
        /// DPI and scaled by the screen's horizontal DPI: at 144 DPI a 50-pixel column becomes 75.
        /// Most columns start read-only; ToggleReadOnly and the click handlers unlock individual
        /// cells.
        /// </summary>
        private void SetupLandedCostDGVColumns()
        {
            // The Graphics object is only needed for DpiX and is disposed when the block ends.
            using (Graphics graphics = this.CreateGraphics())
            {
                // Create override column
                var overrideCheckBoxColumn = new DataGridViewCheckBoxColumn();
                overrideCheckBoxColumn.Name = "Override";
                overrideCheckBoxColumn.HeaderText = "Override";
                // Bound to the Overridden property. This checkbox gates editing of the whole row
                // throughout the control.
                overrideCheckBoxColumn.DataPropertyName = "Overridden";
                dgvLandedCosts.Columns.Add(overrideCheckBoxColumn);
                dgvLandedCosts.Columns["Override"].Width = Convert.ToInt32(50f * graphics.DpiX / 96f);

                // Create total cost column
                dgvLandedCosts.Columns.Add("TotalCost", "Total Cost");
                // Bound to CalculatedCost, but when a parts group is set, PopulateLandedCostGrid
                // overwrites the cell with the group's share.
                dgvLandedCosts.Columns["TotalCost"].DataPropertyName = "CalculatedCost";
                dgvLandedCosts.Columns["TotalCost"].ValueType = typeof(string);
                dgvLandedCosts.Columns["TotalCost"].Width = Convert.ToInt32(50f * graphics.DpiX / 96f);
                dgvLandedCosts.Columns["TotalCost"].ReadOnly = true;
                dgvLandedCosts.Columns["TotalCost"].DefaultCellStyle.Format = "c";
                
                // Create total shipment cost column
                dgvLandedCosts.Columns.Add("TotalShipmentCost", "Total Shipment Cost");
                dgvLandedCosts.Columns["TotalShipmentCost"].DataPropertyName = "TotalShipmentLandedCost";
                dgvLandedCosts.Columns["TotalShipmentCost"].ValueType = typeof(string);
                dgvLandedCosts.Columns["TotalShipmentCost"].Width = Convert.ToInt32(55f * graphics.DpiX / 96f);
                dgvLandedCosts.Columns["TotalShipmentCost"].ReadOnly = true;
                dgvLandedCosts.Columns["TotalShipmentCost"].DefaultCellStyle.Format = "c";

                // Create cost type dropdown
                Dictionary<LandedCostCostType, string> landedCostTypeSource = new Dictionary<LandedCostCostType, string>();
                // Each combo item pairs an enum value with its Description text, or with its name
                // when it has none. A BindingSource over the dictionary yields KeyValuePair items,
                // so Value is displayed and Key is stored. The rate type and distribution method
                // columns follow the same pattern.
                foreach (LandedCostCostType value in Enum.GetValues(typeof(LandedCostCostType)))
                {
                    landedCostTypeSource[value] = GetEnumDescription(value);
                }
                DataGridViewComboBoxColumn landedCostTypeColumn = new DataGridViewComboBoxColumn();
                landedCostTypeColumn.DataSource = new BindingSource(landedCostTypeSource, null);
                landedCostTypeColumn.DisplayMember = "Value";
                landedCostTypeColumn.ValueMember = "Key";
                landedCostTypeColumn.Name = "CostType";
                landedCostTypeColumn.HeaderText = "Cost Type";
                landedCostTypeColumn.DataPropertyName = "CostType";
                dgvLandedCosts.Columns.Add(landedCostTypeColumn);
                dgvLandedCosts.Columns["CostType"].Width = Convert.ToInt32(55f * graphics.DpiX / 96f);
                dgvLandedCosts.Columns["CostType"].ReadOnly = true;

                // Create rate column
                dgvLandedCosts.Columns.Add("Rate", "Rate");
                dgvLandedCosts.Columns["Rate"].DataPropertyName = "Cost";
                dgvLandedCosts.Columns["Rate"].ValueType = typeof(string);
                dgvLandedCosts.Columns["Rate"].Width = Convert.ToInt32(64f * graphics.DpiX / 96f);
                dgvLandedCosts.Columns["Rate"].ReadOnly = true;
                // c4 shows four decimal places, so a rate such as 0.0125 displays in full rather
                // than rounded to two places.
                dgvLandedCosts.Columns["Rate"].DefaultCellStyle.Format = "c4";

                // Create rate type dropdown
                Dictionary<LandedCostRateType, string> landedCostRateTypeSource = new Dictionary<LandedCostRateType, string>();
                foreach (LandedCostRateType value in Enum.GetValues(typeof(LandedCostRateType)))
                {
                    landedCostRateTypeSource[value] = GetEnumDescription(value);
                }
                DataGridViewComboBoxColumn landedCostRateTypeColumn = new DataGridViewComboBoxColumn();
                landedCostRateTypeColumn.DataSource = new BindingSource(landedCostRateTypeSource, null);
                landedCostRateTypeColumn.DisplayMember = "Value";
                landedCostRateTypeColumn.ValueMember = "Key";
                landedCostRateTypeColumn.Name = "RateType";
                landedCostRateTypeColumn.HeaderText = "Per";
                landedCostRateTypeColumn.DataPropertyName = "RateType";
                dgvLandedCosts.Columns.Add(landedCostRateTypeColumn);
                dgvLandedCosts.Columns["RateType"].Width = Convert.ToInt32(120f * graphics.DpiX / 96f);
                dgvLandedCosts.Columns["RateType"].ReadOnly = true;
              
                // Create rate type instruction column
                dgvLandedCosts.Columns.Add("PartInstructionForRateType", "Rate Type Instruction");
                // Editable only when the rate type is PartInstruction and the row is overridden;
                // CellFormatting decides this for each cell.
                dgvLandedCosts.Columns["PartInstructionForRateType"].DataPropertyName = "PartInstructionForRateType";
                dgvLandedCosts.Columns["PartInstructionForRateType"].ValueType = typeof(string);
                dgvLandedCosts.Columns["PartInstructionForRateType"].Width = Convert.ToInt32(100f * graphics.DpiX / 96f);
                dgvLandedCosts.Columns["PartInstructionForRateType"].ReadOnly = true;

                // Create distribution method dropdown
                Dictionary<LandedCostDistributionMethod, string> landedCostDistributionMethodSource = new Dictionary<LandedCostDistributionMethod, string>();
                foreach (LandedCostDistributionMethod value in Enum.GetValues(typeof(LandedCostDistributionMethod)))
                {
                    landedCostDistributionMethodSource[value] = GetEnumDescription(value);
                }

                DataGridViewComboBoxColumn landedCostDistributionMethodColumn = new DataGridViewComboBoxColumn();
                landedCostDistributionMethodColumn.DataSource = new BindingSource(landedCostDistributionMethodSource, null);
                landedCostDistributionMethodColumn.DisplayMember = "Value";
                landedCostDistributionMethodColumn.ValueMember = "Key";
                landedCostDistributionMethodColumn.Name = "DistributionMethod";
                landedCostDistributionMethodColumn.HeaderText = "Distribution Method";
                landedCostDistributionMethodColumn.DataPropertyName = "DistributionMethod";
                dgvLandedCosts.Columns.Add(landedCostDistributionMethodColumn);
                dgvLandedCosts.Columns["DistributionMethod"].Width = Convert.ToInt32(120f * graphics.DpiX / 96f);
                dgvLandedCosts.Columns["DistributionMethod"].ReadOnly = true;

                dgvLandedCosts.Columns.Add("PartInstructionForDistMethod", "Distribution Method Instruction");
                // Editable only when the distribution method is PartInstruction and the row is
                // overridden; CellFormatting decides this for each cell.
                dgvLandedCosts.Columns["PartInstructionForDistMethod"].DataPropertyName = "PartInstructionForDistribution";
                dgvLandedCosts.Columns["PartInstructionForDistMethod"].ValueType = typeof(string);
                dgvLandedCosts.Columns["PartInstructionForDistMethod"].Width = Convert.ToInt32(100f * graphics.DpiX / 96f);
                dgvLandedCosts.Columns["PartInstructionForDistMethod"].ReadOnly = true;

                // Create order column
                dgvLandedCosts.Columns.Add("Order", "Order");
                dgvLandedCosts.Columns["Order"].DataPropertyName = "Order";
                dgvLandedCosts.Columns["Order"].ValueType = typeof(string);
                dgvLandedCosts.Columns["Order"].Width = Convert.ToInt32(50f * graphics.DpiX / 96f);
                dgvLandedCosts.Columns["Order"].ReadOnly = true;
                // The format '##;''' shows positive numbers as digits and shows both zero and
                // negatives as blank. CellValidating stores -1 for a blank order, so 3 displays as
                // 3 and -1 displays as empty.
                dgvLandedCosts.Columns["Order"].DefaultCellStyle.Format = "##;''";

                // Create template number column
                dgvLandedCosts.Columns.Add("TemplateNumber", "Template #");
                // Bound to LandedCostTemplateID; the Override handler reads this cell to reload
                // the template.
                dgvLandedCosts.Columns["TemplateNumber"].DataPropertyName = "LandedCostTemplateID";
                dgvLandedCosts.Columns["TemplateNumber"].Width = Convert.ToInt32(70f * graphics.DpiX / 96f);
                dgvLandedCosts.Columns["TemplateNumber"].ReadOnly = true;

                // Create across shipment column
                var acrossShipmentCheckBoxColumn = new DataGridViewCheckBoxColumn();
                acrossShipmentCheckBoxColumn.Name = "CalculateAcrossShipment";
                acrossShipmentCheckBoxColumn.HeaderText = "Calculate Across Shipment";
                acrossShipmentCheckBoxColumn.DataPropertyName = "CalculateAcrossShipment";
                dgvLandedCosts.Columns.Add(acrossShipmentCheckBoxColumn);
                dgvLandedCosts.Columns["CalculateAcrossShipment"].Width = Convert.ToInt32(80f * graphics.DpiX / 96f);
                dgvLandedCosts.Columns["CalculateAcrossShipment"].ReadOnly = true;

                // Create name column
                dgvLandedCosts.Columns.Add("Name", "Name");
                dgvLandedCosts.Columns["Name"].DataPropertyName = "Name";
                dgvLandedCosts.Columns["Name"].Width = Convert.ToInt32(100f * graphics.DpiX / 96f);
                dgvLandedCosts.Columns["Name"].ReadOnly = true;

                // Create description column
                dgvLandedCosts.Columns.Add("Description", "Description");
                dgvLandedCosts.Columns["Description"].DataPropertyName = "Description";
                dgvLandedCosts.Columns["Description"].Width = Convert.ToInt32(175f * graphics.DpiX / 96f);
                dgvLandedCosts.Columns["Description"].ReadOnly = true;

                // Create filter button column
                DataGridViewButtonColumn filterButtonColumn = new DataGridViewButtonColumn();
                filterButtonColumn.HeaderText = "Filters";
                filterButtonColumn.Name = "Filters";
                filterButtonColumn.Text = "Filters...";
                // Every button shows the column's text. The column is unbound, and
                // CellContentClick handles its clicks.
                filterButtonColumn.UseColumnTextForButtonValue = true;
                dgvLandedCosts.Columns.Add(filterButtonColumn);
                dgvLandedCosts.Columns["Filters"].Width = Convert.ToInt32(75f * graphics.DpiX / 96f);
                dgvLandedCosts.Columns["Filters"].Resizable = DataGridViewTriState.False;

            }
        }

        /// <summary>
        /// Reads the DescriptionAttribute on the enum field named by value.ToString(), falling back
        /// to that name. It is only called with values from Enum.GetValues, so GetField finds a
        /// declared member.
        /// </summary>
        private string GetEnumDescription(Enum value)
        {
            DescriptionAttribute[] attributes = (DescriptionAttribute[])value.GetType().GetField(value.ToString()).GetCustomAttributes(typeof(DescriptionAttribute), false);
            if (attributes != null && attributes.Length > 0)
                return attributes[0].Description;
            else
                return value.ToString();
        }
        
        /// <summary>
        /// Sets the editable cells of one row to ReadOnly, then reopens or locks one cell by cost
        /// type. A non-overridden row (ReadOnly true) still lets Rate be edited when the cost type
        /// is Manual. An overridden row locks RateType unless the cost type is Auto. Example:
        /// Override checked with CostType Manual leaves every listed cell editable except RateType.
        /// </summary>
        private void ToggleReadOnly(DataGridViewRow dr, bool ReadOnly)
        {
            dr.Cells["DistributionMethod"].ReadOnly = ReadOnly;
            dr.Cells["CostType"].ReadOnly = ReadOnly;
            dr.Cells["Order"].ReadOnly = ReadOnly;
            dr.Cells["Name"].ReadOnly = ReadOnly;
            dr.Cells["Description"].ReadOnly = ReadOnly;
            dr.Cells["RateType"].ReadOnly = ReadOnly;
            dr.Cells["Rate"].ReadOnly = ReadOnly;
            dr.Cells["PartInstructionForRateType"].ReadOnly = ReadOnly;
            dr.Cells["PartInstructionForDistMethod"].ReadOnly = ReadOnly;
            dr.Cells["CalculateAcrossShipment"].ReadOnly = ReadOnly;

            // for read only lock rate because it's a calculated field
            if(ReadOnly)
                dr.Cells["Rate"].ReadOnly = (LandedCostCostType)dr.Cells["CostType"].Value != LandedCostCostType.Manual;   // only allow manual calcution to be editable
            else
            {
                // if Cost Type is not auto, lock RateType
                dr.Cells["RateType"].ReadOnly = (LandedCostCostType)dr.Cells["CostType"].Value != LandedCostCostType.Auto;
                if (dr.Cells["RateType"].ReadOnly)
                    dr.Cells["RateType"].ToolTipText = "";
                else
                    dr.Cells["RateType"].ToolTipText = "This field is only available when the cost type is Auto";
            }
        }

        #endregion

        #region Read Only Security
        /// <summary>
        /// A user holding the MPPurchaseOrderReadOnly right gets a view-only control. Toolbar items
        /// are disabled and grid columns are set read-only, but the grid and its panels stay
        /// enabled so rows can still be scrolled and selected.
        /// </summary>
        private void SetReadOnlyControls()
        {
            if (m_oAppObject.User.ValidateSecurity("MPPurchaseOrderReadOnly"))
            {
                DisableAllEditingControls();
                dgvLandedCosts.Enabled = true;
                panel3.Enabled = true;
                panel1.Enabled = true;

            }
        }

        /// <summary>
        /// Walks the control tree from the top. Containers, the grid and the tool strip stay
        /// enabled and any other control is disabled. DisableAllEditingChildControls then locks the
        /// grid's columns and the tool strip's items.
        /// </summary>
        private void DisableAllEditingControls()
        {
            foreach (Control c in this.Controls)
            {
                c.Enabled = ControlShouldBeEnabledHelper(c);
                DisableAllEditingChildControls(c);
            }
        }

        /// <summary>
        /// Tool strip items are not child controls, so they are disabled through Items. Grid
        /// columns are made read-only because the grid itself stays enabled. The method recurses
        /// into every child control.
        /// </summary>
        private void DisableAllEditingChildControls(Control parent)
        {
            if (parent is ToolStrip)
            {
                foreach (object o in ((ToolStrip)parent).Items)
                {
                    ((ToolStripItem)o).Enabled = false;
                }
            }
            if (parent is DataGridView)
            {
                foreach (object o in ((DataGridView)parent).Columns)
                {
                    ((DataGridViewColumn)o).ReadOnly = true;
                }
            }
            foreach (Control c in parent.Controls)
            {
                c.Enabled = ControlShouldBeEnabledHelper(c);
                DisableAllEditingChildControls(c);
            }
        }

        /// <summary>
        /// Returns true for container types and for DataGridView and ToolStrip, whose contents are
        /// locked separately; any other control type is disabled.
        /// </summary>
        private bool ControlShouldBeEnabledHelper(Control c)
        {
            if (c is TabControl || c is TabPage || c is Panel || c is GroupBox || c is TableLayoutPanel || c is DataGridView || c is ToolStrip || c is SplitContainer)
                return true;

            return false;
        }

        #endregion


        /// <summary>
        /// Colours each row whose LandedCost reports a PartInstructionError light salmon and puts
        /// the error text on every cell's tooltip. Rows without an error keep their existing colour
        /// and tooltips, and hidden rows are marked as well.
        /// </summary>
        private void SetPartInstructionWarning()
        {
            foreach (DataGridViewRow row in dgvLandedCosts.Rows)
            { 
                LandedCost lc = (LandedCost)row.DataBoundItem;
                if (lc.PartInstructionError != null)
                {
                    row.DefaultCellStyle.BackColor = Color.LightSalmon;
                    foreach (DataGridViewCell cell in row.Cells)
                    {
                        cell.ToolTipText = lc.PartInstructionError;
                    }
                }
            }
        }

        #region Datagrid Events

        /// <summary>
        /// Handles button and checkbox clicks through the current cell, for data rows only. The
        /// Filters button opens the cost's filter dialog when the row is overridden. Clicking
        /// Override requires a vendor, and unchecking it reloads the row's values from the cost's
        /// template.
        /// </summary>
        private void dgvLandedCosts_CellContentClick(object sender, DataGridViewCellEventArgs e)
        {
            if (dgvLandedCosts.CurrentCell != null)
            {
                if (e.RowIndex > -1)
                {
                    if ((dgvLandedCosts.CurrentCell.ColumnIndex == dgvLandedCosts.Columns.IndexOf(dgvLandedCosts.Columns["Filters"]))) // Filters
                    {
                        // Filters can only be edited on overridden rows. The dialog receives the
                        // cost's Filters collection, and the grid is refreshed after the dialog
                        // closes so the costs are recalculated.
                        if ((bool)dgvLandedCosts.CurrentRow.Cells["Override"].Value)
                        {
                            LandedCost lc = (LandedCost)dgvLandedCosts.CurrentRow.DataBoundItem;
                            FormLandedCostFilters formLandedCostFilters = new FormLandedCostFilters();
                            formLandedCostFilters.Initialize(m_oDataAccess, m_oAppObject, m_oIcon, lc.Filters);
                            formLandedCostFilters.ShowDialog();
                            // A form shown with ShowDialog is not disposed when it closes, so it
                            // is disposed here.
                            formLandedCostFilters.Dispose();
                            RefreshGrid();

                        }
                        else
                        {
                            MessageBox.Show(Strings.PleaseCheckTheOverrideCheckBoxToApplyFilters, Strings.PurchaseOrder, MessageBoxButtons.OK, MessageBoxIcon.Warning);
                        }
                    }
                    else if (dgvLandedCosts.CurrentCell.ColumnIndex == dgvLandedCosts.Columns.IndexOf(dgvLandedCosts.Columns["Override"]))// Override
                    {
                        if (m_oPurchaseOrder.VendorID != 0)
                        {
                            // EditedFormattedValue holds the checkbox's new state before it is
                            // committed, so the read-only flags follow the click: checking unlocks
                            // the row and unchecking locks it.
                            ToggleReadOnly(dgvLandedCosts.CurrentRow, !(bool)dgvLandedCosts.CurrentCell.EditedFormattedValue);
                            // Unchecking discards the row's overrides. The template is read again
                            // by the row's template ID, its values are written into the cells, and
                            // the grid is refreshed. If the template is not found, the cells keep
                            // their current values.
                            if (!(bool)dgvLandedCosts.CurrentCell.EditedFormattedValue)
                            {
                                int landedCostTemplateID = (int)dgvLandedCosts.CurrentRow.Cells["TemplateNumber"].Value;
                                DataTable dt = m_oDataAccess.GetLandedCostTemplateByTemplateID(landedCostTemplateID);
                                if (dt.Rows.Count > 0)
                                {
                                    DataTable filters = m_oDataAccess.GetLandedCostTemplateFiltersByTemplateID(landedCostTemplateID);
                                    LandedCost newLC = LandedCostLib.CreateLandedCostFromDataRow(dt.Rows[0], filters);
                                    dgvLandedCosts.CurrentRow.Tag = newLC; //store template landed cost to track changes
                                    dgvLandedCosts.CurrentRow.Cells["DistributionMethod"].Value = (int)newLC.DistributionMethod;
                                    dgvLandedCosts.CurrentRow.Cells["CostType"].Value = (int)newLC.CostType;
                                    dgvLandedCosts.CurrentRow.Cells["Rate"].Value = newLC.Cost;
                                    dgvLandedCosts.CurrentRow.Cells["RateType"].Value = (int)newLC.RateType;
                                    dgvLandedCosts.CurrentRow.Cells["Order"].Value = newLC.Order;
                                    dgvLandedCosts.CurrentRow.Cells["Name"].Value = newLC.Name;
                                    dgvLandedCosts.CurrentRow.Cells["Description"].Value = newLC.Description;
                                    dgvLandedCosts.CurrentRow.Cells["Override"].Value = false;
                                    dgvLandedCosts.CurrentRow.Cells["PartInstructionForRateType"].Value = newLC.PartInstructionForRateType;
                                    dgvLandedCosts.CurrentRow.Cells["PartInstructionForDistMethod"].Value = newLC.PartInstructionForDistribution;
                                    dgvLandedCosts.CurrentRow.Cells["CalculateAcrossShipment"].Value = newLC.CalculateAcrossShipment;
                                    RefreshGrid();
                                }
                            }
                        }
                        else
                        {
                            // Without a vendor, the checkbox is forced back to unchecked before
                            // the message is shown.
                            dgvLandedCosts.CurrentRow.Cells["Override"].Value = false;
                            MessageBox.Show("Please select a vendor first.", "Purchase Order", MessageBoxButtons.OK);
                        }
                    }
                }
            }
        }

        /// <summary>
        /// On an overridden row, clicking Rate Type unlocks it only when the cost type is Auto;
        /// otherwise the rate type is reset to NoValue and locked. On any other row, clicking Rate
        /// unlocks it only for a Manual cost type, the same rule ToggleReadOnly uses.
        /// </summary>
        private void dgvLandedCosts_CellClick(object sender, DataGridViewCellEventArgs e)
        {
            if (dgvLandedCosts.CurrentRow != null)
            {
                if ((bool)dgvLandedCosts.CurrentRow.Cells["Override"].Value && (dgvLandedCosts.CurrentCell.ColumnIndex == dgvLandedCosts.Columns.IndexOf(dgvLandedCosts.Columns["RateType"])) )
                {
                    // A null or DBNull cost type is treated as not Auto.
                    if(dgvLandedCosts.CurrentRow.Cells["CostType"].Value != null &&
                        dgvLandedCosts.CurrentRow.Cells["CostType"].Value != DBNull.Value &&
                            (int) dgvLandedCosts.CurrentRow.Cells["CostType"].Value == (int) LandedCostCostType.Auto)
                    {
                        dgvLandedCosts.CurrentRow.Cells["RateType"].ReadOnly = false;
                        dgvLandedCosts.CurrentRow.Cells["RateType"].ToolTipText = "";
                    }
                    else
                    {
                        dgvLandedCosts.CurrentRow.Cells["RateType"].Value = LandedCostRateType.NoValue;
                        dgvLandedCosts.CurrentRow.Cells["RateType"].ReadOnly = true;
                        dgvLandedCosts.CurrentRow.Cells["RateType"].ToolTipText = "This field is only available when the cost type is Auto";
                    }
                }
                else if( !(bool)dgvLandedCosts.CurrentRow.Cells["Override"].Value && (dgvLandedCosts.CurrentCell.ColumnIndex == dgvLandedCosts.Columns["Rate"].Index))
                {
                    // only make rate field editable for a manual cost type
                    dgvLandedCosts.CurrentRow.Cells["Rate"].ReadOnly = (int)dgvLandedCosts.CurrentRow.Cells["CostType"].Value != (int)LandedCostCostType.Manual;
                }
            }
        }

        /// <summary>
        /// After a Cost Type edit, a non-zero cost type resets Rate Type to NoValue and locks it,
        /// while zero or an empty value unlocks it. Then, in the five cost-driving columns, a
        /// committed value whose text differs from m_sValueOnEnter turns the row yellow. Example: a
        /// Rate entered as 12.5 and left as 15 marks the row; leaving it at 12.5 does not.
        /// </summary>
        private void dgvLandedCosts_CellEndEdit(object sender, DataGridViewCellEventArgs e)
        {
            if (dgvLandedCosts.CurrentCell.ColumnIndex == dgvLandedCosts.Columns.IndexOf(dgvLandedCosts.Columns["CostType"]))
            {
                if (dgvLandedCosts.CurrentCell.Value != null && dgvLandedCosts.CurrentCell.Value != DBNull.Value && (int)dgvLandedCosts.CurrentCell.Value != 0)
                {
                    dgvLandedCosts.CurrentRow.Cells["RateType"].Value = LandedCostRateType.NoValue;
                    dgvLandedCosts.CurrentRow.Cells["RateType"].ReadOnly = true;
                    dgvLandedCosts.CurrentRow.Cells["RateType"].ToolTipText = "This field is only available when the cost type is Auto";
                }
                else
                {
                    dgvLandedCosts.CurrentRow.Cells["RateType"].ReadOnly = false;
                    dgvLandedCosts.CurrentRow.Cells["RateType"].ToolTipText = "";

                }
            }

            if (e.ColumnIndex == dgvLandedCosts.Columns["Rate"].Index ||
                             e.ColumnIndex == dgvLandedCosts.Columns["RateType"].Index ||
                             e.ColumnIndex == dgvLandedCosts.Columns["CostType"].Index ||
                             e.ColumnIndex == dgvLandedCosts.Columns["DistributionMethod"].Index ||
                             e.ColumnIndex == dgvLandedCosts.Columns["Order"].Index)
            {
                // Skipped while refreshing, so values written by PopulateLandedCostGrid do not
                // mark rows. The yellow lasts until the next rebinding rebuilds the rows.
                if (!dgvLandedCosts[e.ColumnIndex, e.RowIndex].ReadOnly
                    && !m_CurrentlyRefreshing
                    && dgvLandedCosts[e.ColumnIndex, e.RowIndex].Value != null
                    && m_sValueOnEnter != dgvLandedCosts[e.ColumnIndex, e.RowIndex].Value.ToString())
                {
                    m_sValueOnEnter = "";
                    dgvLandedCosts.Rows[e.RowIndex].DefaultCellStyle.BackColor = Color.Yellow;
                }
            }

        }
        /// <summary>
        /// Without a parts group, removing a row from the bound grid also removes its cost from the
        /// order's list. With a group, the cost stays on the order and gets a PurchasedPartsGroup
        /// filter for this group with PPGFilterInclusive false. The grid is refreshed either way,
        /// and PopulateLandedCostGrid hides any cost that LandedCostApplies rejects.
        /// </summary>
        private void tsbDeleteLandedCost_Click(object sender, EventArgs e)
        {
            if (dgvLandedCosts.CurrentRow != null)
            {
                if (dgvLandedCosts.CurrentRow.Index > -1)
                {
                    if (m_oPurchasedPartsGroup == null)
                    {
                        dgvLandedCosts.Rows.Remove(dgvLandedCosts.CurrentRow);
                    }
                    else
                    {
                        LandedCostFilter pppFilter = new LandedCostFilter();
                        pppFilter.Name = m_oPurchasedPartsGroup.PartCode;
                        pppFilter.FilterType = LandedCostFilterType.PurchasedPartsGroup;
                        pppFilter.PPGFilterInclusive = false;
                        pppFilter.PPGFilter = (PurchasedPartsGroup)m_oPurchasedPartsGroup.Clone();
                        ((LandedCost)dgvLandedCosts.CurrentRow.DataBoundItem).Filters.Add(pppFilter);
                    }
                    RefreshGrid();
                }
            }
        }

        /// <summary>
        /// Opens the template chooser modally and tells it whether the order is a blanket order. On
        /// OK, it builds a LandedCost from the chosen template row and its filters, sets it to this
        /// order and appends it. With a parts group, the new cost gets NoneAcrossShipment and an
        /// inclusive filter for this group, so PopulateLandedCostGrid shows it with a zero share in
        /// this view.
        /// </summary>
        private void tsbAddLandedCost_Click(object sender, EventArgs e)
        {
            FormLandedCostTemplateChooser formLandedCostTemplateChooser = new FormLandedCostTemplateChooser();
            formLandedCostTemplateChooser.Initialize(m_oDataAccess, m_oAppObject, m_oIcon, m_oPurchaseOrder.PurchaseOrderType == PurchaseOrderType.Blanket);

            formLandedCostTemplateChooser.ShowDialog();
            if (formLandedCostTemplateChooser.DialogResult == DialogResult.OK)
            {
                var selectedRow = formLandedCostTemplateChooser.SelectedTemplateRow;
                DataTable selectedTemplateFilters = m_oDataAccess.GetLandedCostTemplateFiltersByTemplateID((int)selectedRow["LandedCostTemplateID"]);
                LandedCost lc = LandedCostLib.CreateLandedCostFromDataRow(selectedRow, selectedTemplateFilters);
                lc.PurchaseOrderID = m_oPurchaseOrder.PurchaseOrderID;
                if (m_oPurchasedPartsGroup != null)
                {
                    lc.DistributionMethod = LandedCostDistributionMethod.NoneAcrossShipment;
                    LandedCostFilter newFilter = new LandedCostFilter();
                    newFilter.Name = m_oPurchasedPartsGroup.PartCode;
                    newFilter.FilterType = LandedCostFilterType.PurchasedPartsGroup;
                    newFilter.PPGFilterInclusive = true;
                    newFilter.PPGFilter = (PurchasedPartsGroup)m_oPurchasedPartsGroup.Clone();
                    lc.Filters.Add(newFilter);
                }
                m_oPurchaseOrder.LandedCosts.Add(lc);
                RefreshGrid();
            }
            // The chooser is disposed whether or not OK was pressed, after SelectedTemplateRow has
            // been read.
            formLandedCostTemplateChooser.Dispose();
            formLandedCostTemplateChooser = null;
        }

        /// <summary>
        /// Recalculates and repopulates without changing any cost.
        /// </summary>
        private void tsbRefresh_Click(object sender, EventArgs e)
        {
            RefreshGrid();
        }

        /// <summary>
        /// Checks the typed text before it is committed, but only on overridden rows, or in the
        /// Rate column when the cost type value is 2. Setting e.Cancel keeps focus in the cell
        /// until the text is valid. Rate accepts a number with an optional leading or trailing
        /// dollar sign, and parentheses mean negative: ($5.00) becomes -5.00 before the numeric
        /// check. Name and Description may not be empty.
        /// </summary>
        private void dgvLandedCosts_CellValidating(object sender, DataGridViewCellValidatingEventArgs e)
        {
            if ((bool)dgvLandedCosts.Rows[e.RowIndex].Cells["Override"].Value || 
                (e.ColumnIndex == dgvLandedCosts.Columns["Rate"].Index && (int)dgvLandedCosts.Rows[e.RowIndex].Cells["CostType"].Value == 2))
            {
                if (e.ColumnIndex == dgvLandedCosts.Columns["Rate"].Index)
                {
                    //validate that the rate field gets numbers
                    string field = e.FormattedValue.ToString();
                    if (field.Contains("(") && field.Contains(")"))
                    {
                        field = field.Replace("$", "").Replace("(", "").Replace(")", "");
                        field = "-" + field;
                    }
                    if ((field.StartsWith("$") && !LandedCostLib.IsNumeric(field.Substring(1))) ||
                        (field.EndsWith("$") && !LandedCostLib.IsNumeric(field.Substring(0, field.Length-1))) ||
                        (!field.StartsWith("$") && !field.EndsWith("$") && !LandedCostLib.IsNumeric(field)))
                    {
                        MessageBox.Show("Rate values must be numeric", "Landed Cost Error", MessageBoxButtons.OK, MessageBoxIcon.Error);
                        e.Cancel = true;
                        return;
                    }
                }
                else if (e.ColumnIndex == dgvLandedCosts.Columns["Name"].Index && e.FormattedValue.ToString().Length == 0)
                {
                    MessageBox.Show("Please enter a name for each landed cost", "Landed Cost Error", MessageBoxButtons.OK, MessageBoxIcon.Error);
                    e.Cancel = true;
                    return;
                }
                else if (e.ColumnIndex == dgvLandedCosts.Columns["Description"].Index && e.FormattedValue.ToString().Length == 0)
                {
                    MessageBox.Show("Please enter a description for each landed cost", "Landed Cost Error", MessageBoxButtons.OK, MessageBoxIcon.Error);
                    e.Cancel = true;
                    return;
                }
                else if (e.ColumnIndex == dgvLandedCosts.Columns["Order"].Index)
                {
                    // A blank order is stored as -1, which the column format shows as blank. Any
                    // other text must parse to an integer of at least 1: 0 or abc is rejected and
                    // 2 is accepted.
                    string textOrder = e.FormattedValue.ToString();
                    int valOrder = 0;
                    if (textOrder == "")
                    {
                        dgvLandedCosts[e.ColumnIndex, e.RowIndex].Value = -1;
                        return;
                    }
                    else if (!int.TryParse(textOrder, out valOrder) || valOrder < 1)
                    {
                        MessageBox.Show("Order values must be positive integers (leave blank for no order)", "Landed Cost Error", MessageBoxButtons.OK, MessageBoxIcon.Error);
                        e.Cancel = true;
                        return;
                    }
                }
            }
        }
                  
        /// <summary>
        /// Records the starting value that CellEndEdit uses to detect a change, and gives an empty
        /// editable combo cell a value before editing starts.
        /// </summary>
        private void dgvLandedCosts_CellEnter(object sender, DataGridViewCellEventArgs e)
        {
            if (e.ColumnIndex == dgvLandedCosts.Columns["Rate"].Index ||
                e.ColumnIndex == dgvLandedCosts.Columns["RateType"].Index ||
                e.ColumnIndex == dgvLandedCosts.Columns["CostType"].Index ||
                e.ColumnIndex == dgvLandedCosts.Columns["Order"].Index)
            {
                if (!dgvLandedCosts[e.ColumnIndex, e.RowIndex].ReadOnly)
                    m_sValueOnEnter = dgvLandedCosts[e.ColumnIndex, e.RowIndex].Value.ToString();
            }
            if (e.ColumnIndex == dgvLandedCosts.Columns["CostType"].Index ||
                e.ColumnIndex == dgvLandedCosts.Columns["RateType"].Index ||
                e.ColumnIndex == dgvLandedCosts.Columns["DistributionMethod"].Index)
            {
                if (!dgvLandedCosts[e.ColumnIndex, e.RowIndex].ReadOnly && dgvLandedCosts[e.ColumnIndex, e.RowIndex].Value == DBNull.Value)
                    dgvLandedCosts[e.ColumnIndex, e.RowIndex].Value = 0; // can't have blanks in comboboxes
            }
        }

        /// <summary>
        /// Runs whenever a cell is formatted for display and sets the read-only state and colour of
        /// the two part instruction cells from their row's rate type or distribution method. A
        /// DBNull or non-PartInstruction value locks the instruction cell and greys it. Otherwise,
        /// if the row's Override box is checked, including a tick not yet committed, the cell
        /// unlocks. It also gets back the window colour unless the cost has a part instruction
        /// error.
        /// </summary>
        private void dgvLandedCosts_CellFormatting(object sender, DataGridViewCellFormattingEventArgs e)
        {
            if (e.ColumnIndex == dgvLandedCosts.Columns["PartInstructionForRateType"].Index && dgvLandedCosts.Columns["PartInstructionForRateType"].Visible)
            {
                //if rate type is not partinstruction, can't be edited
                if (dgvLandedCosts.Rows[e.RowIndex].Cells["RateType"].Value == DBNull.Value ||
                    ((dgvLandedCosts.Rows[e.RowIndex].Cells["RateType"].Value != null) && (dgvLandedCosts.Rows[e.RowIndex].Cells["RateType"].Value != DBNull.Value) && 
                    (Convert.ToByte(dgvLandedCosts.Rows[e.RowIndex].Cells["RateType"].Value) != (byte)LandedCostRateType.PartInstruction)))
                {
                    dgvLandedCosts.Rows[e.RowIndex].Cells["PartInstructionForRateType"].ReadOnly = true;
                    dgvLandedCosts.Rows[e.RowIndex].Cells["PartInstructionForRateType"].Style.BackColor = System.Drawing.Color.LightGray;
                }
                else if ((bool)dgvLandedCosts.Rows[e.RowIndex].Cells["Override"].EditedFormattedValue)
                {
                    dgvLandedCosts.Rows[e.RowIndex].Cells["PartInstructionForRateType"].ReadOnly = false;
                    if (((LandedCost)dgvLandedCosts.Rows[e.RowIndex].DataBoundItem).PartInstructionError == null)
                    {
                        dgvLandedCosts.Rows[e.RowIndex].Cells["PartInstructionForRateType"].Style.BackColor = m_dataGridViewCellStyle1.BackColor;
                    }
                }
            }
            // The distribution method instruction follows the same rule. Convert.ToByte lets the
            // comparison work whether the cell holds an enum value or an int.
            if (e.ColumnIndex == dgvLandedCosts.Columns["PartInstructionForDistMethod"].Index && dgvLandedCosts.Columns["PartInstructionForDistMethod"].Visible)
            {
                //if dist method is not partinstruction, can't be edited
                if (dgvLandedCosts.Rows[e.RowIndex].Cells["DistributionMethod"].Value == DBNull.Value ||
                    ((dgvLandedCosts.Rows[e.RowIndex].Cells["DistributionMethod"].Value != null) &&
                    (dgvLandedCosts.Rows[e.RowIndex].Cells["DistributionMethod"].Value != DBNull.Value) && 
                    (Convert.ToByte(dgvLandedCosts.Rows[e.RowIndex].Cells["DistributionMethod"].Value) != (byte)LandedCostDistributionMethod.PartInstruction)))
                {
                    dgvLandedCosts.Rows[e.RowIndex].Cells["PartInstructionForDistMethod"].ReadOnly = true;
                    dgvLandedCosts.Rows[e.RowIndex].Cells["PartInstructionForDistMethod"].Style.BackColor = System.Drawing.Color.LightGray;
                }
                else if ((bool)dgvLandedCosts.Rows[e.RowIndex].Cells["Override"].EditedFormattedValue)
                {
                    dgvLandedCosts.Rows[e.RowIndex].Cells["PartInstructionForDistMethod"].ReadOnly = false;
                    if (((LandedCost)dgvLandedCosts.Rows[e.RowIndex].DataBoundItem).PartInstructionError == null)
                    {
                        dgvLandedCosts.Rows[e.RowIndex].Cells["PartInstructionForDistMethod"].Style.BackColor = m_dataGridViewCellStyle1.BackColor;
                    }
                }
            }
        }

        /// <summary>
        /// Leaving an editable part instruction cell refreshes the grid so the costs are
        /// recalculated. BeginInvoke defers the refresh until the cell change has finished, because
        /// PopulateLandedCostGrid sets CurrentCell and the grid does not allow that from inside its
        /// own cell-change events.
        /// </summary>
        private void dgvLandedCosts_CellLeave(object sender, DataGridViewCellEventArgs e)
        {
            if (!m_CurrentlyRefreshing && !dgvLandedCosts.Rows[e.RowIndex].Cells[e.ColumnIndex].ReadOnly)
            {
                if (e.ColumnIndex == dgvLandedCosts.Columns["PartInstructionForRateType"].Index || e.ColumnIndex == dgvLandedCosts.Columns["PartInstructionForDistMethod"].Index)
                {
                    //refresh grid to update any changed values
                    BeginInvoke(new MethodInvoker(RefreshGrid));
                }
            }
        }

        /// <summary>
        /// Every editing control gets a white background and left alignment, whatever colour its
        /// row has.
        /// </summary>
        private void dgvLandedCosts_EditingControlShowing(object sender, DataGridViewEditingControlShowingEventArgs e)
        {
            e.CellStyle.BackColor = System.Drawing.Color.White;

            e.CellStyle.Alignment = DataGridViewContentAlignment.MiddleLeft;
        }

        #endregion
        }
}
