/*
 * Shows and edits a purchase order's landed costs and works out how much of each lands on each
 * purchased parts group. Initialize supplies data access, the order and optionally one parts
 * group, and builds the grid columns; SetLandedCostList and SetPurchasedPartsGroupList supply the
 * data before RefreshGrid. Each refresh runs CalculateLandedCosts, which sorts the costs by Order,
 * prices each with CalculateUndistributedCost and spreads it with CalculateDistributedCost. Every
 * share is added to a running base-plus-landed total per group that later costs and range filters
 * read. With a parts group set, the grid hides costs that don't apply to it and shows only its
 * share.
 */
using System;
using System.Collections.Generic;
using System.Windows.Forms;
using System.Data;
using System.Linq;
using System.Runtime.CompilerServices;
using System.ComponentModel;
using System.Drawing;
using ZALDETIA.SchedulerNET;
using TormeVex;

namespace ZALDETIA.SchedulerNET
{
    public partial class LandedCostControl : UserControl
    {
        /// <summary>
        /// Set by Initialize; supplies the configuration, template rows and filter rows used below.
        /// </summary>
        private BaseDataAccess m_oDataAccess;
        private ZALDETIA.ApplicationObject.clsApplicationObject m_oAppObject;
        /// <summary>
        /// Taken from the data access in Initialize; its AlternateRowColor paints the alternate
        /// grid rows.
        /// </summary>
        private SchedulerConfiguration m_oConfig;
        private Icon m_oIcon;
        /// <summary>
        /// Replaced in Initialize; its IsStock flag goes to every parts group comparison, and its
        /// PurchaseOrderID and VendorID are read by the add, default and override paths.
        /// </summary>
        private PurchaseOrder m_oPurchaseOrder = new PurchaseOrder();
        /// <summary>
        /// Null when the control shows the whole order's costs. When set, the grid becomes a
        /// per-group view: rows whose filters exclude this group are hidden, Total Cost shows this
        /// group's share, Delete adds an exclusion filter instead of removing the row, and Add
        /// limits the new cost to this group.
        /// </summary>
        private PurchasedPart m_oPurchasedPartsGroup;
        /// <summary>
        /// The list the grid binds to; CalculateLandedCosts sorts it in place, so after a refresh
        /// its order follows Order, then template ID.
        /// </summary>
        private List<LandedCost> m_lLandedCosts = new List<LandedCost>();
        /// <summary>
        /// Every parts group on the order; each landed cost is priced and spread over the ones its
        /// filters let through.
        /// </summary>
        private List<PurchasedPart> m_lPurchasedPartsGroups = new List<PurchasedPart>();

        /// <summary>
        /// Scratch totals over the groups one landed cost applies to. CalculateUndistributedCost
        /// resets and fills them, and CalculateLandedCosts then passes them as the denominators for
        /// that same cost, so the two calls must stay paired per cost.
        /// </summary>
        private decimal m_fQuantityForLC;
        private decimal m_fVolumeForLC;
        private decimal m_fWeightForLC;
        private decimal m_fBaseCostForLC;
        private decimal m_fBaseAndLandedCostForLC;

        /// <summary>
        /// Text of the cell when it was entered; CellEndEdit compares against it to decide whether
        /// to highlight the row as changed.
        /// </summary>
        private string m_sValueOnEnter = "";
        /// <summary>
        /// True only while RefreshGrid runs, so value changes made by the refresh itself don't mark
        /// rows as edited.
        /// </summary>
        private bool m_CurrentlyRefreshing = false;

        /// <summary>
        /// Plain and alternate row styles; in the per-group view PopulateLandedCostGrid assigns
        /// them to each visible row.
        /// </summary>
        private DataGridViewCellStyle m_dataGridViewCellStyle1 = new DataGridViewCellStyle();
        private DataGridViewCellStyle m_dataGridViewCellStyle2 = new DataGridViewCellStyle();

        /// <summary>
        /// The dictionary containing the running total for base and landed cost for each purchased parts group.
        /// This dictionary is only accessed through the GetPPGBaseAndLandedCost method and the code in the LC distribution methods (identical)
        /// </summary>
        private Dictionary<PurchasedPart, decimal> m_dicRunningPPGBaseAndLandedCost = new Dictionary<PurchasedPart, decimal>();
                
        /// <summary>
        /// Landed cost control
        /// </summary>
        public LandedCostControl()
        {    
            InitializeComponent();
        }

        /// <summary>
        /// Initialize with the required information
        /// </summary>
        /// <param name="dataAccess"></param>
        /// <param name="appObject"></param>
        /// <param name="oPurchaseOrder"></param>
        /// <param name="oPurchasedPartsGroup"></param>
        public void Initialize(BaseDataAccess dataAccess, ZALDETIA.ApplicationObject.clsApplicationObject appObject, PurchaseOrder oPurchaseOrder, Icon oIcon,PurchasedPart oPurchasedPartsGroup)
        {
            // Must run before any refresh: the columns every handler looks up by name are created
            // here, and dataAccess is dereferenced at once for its SchedulerConfiguration.
            m_oDataAccess = dataAccess;
            m_oAppObject = appObject;
            m_oConfig = m_oDataAccess.SchedulerConfiguration;
            m_oPurchaseOrder = oPurchaseOrder;
            m_oIcon = oIcon;
            m_oPurchasedPartsGroup = oPurchasedPartsGroup;

            dgvLandedCosts.AutoGenerateColumns = false;

            SetupLandedCostDGVColumns();
        }

        /// <summary>
        /// Set the list of landed costs that this control will display
        /// </summary>
        /// <param name="lLandedCosts"></param>
        public void SetLandedCostList(List<LandedCost> lLandedCosts)
        {
            // Keeps the caller's list itself, so refreshes sort and recalculate that same list and
            // Add appends to it.
            m_lLandedCosts = lLandedCosts;
        }

        /// <summary>
        /// Set the list of purchased parts groups that this control will use as the basis for calculating landed costs
        /// </summary>
        /// <param name="lPurchasedPartsGroups"></param>
        public void SetPurchasedPartsGroupList(List<PurchasedPart> lPurchasedPartsGroups)
        {
            // Also kept by reference; the calculation reads these groups but never adds or removes
            // any.
            m_lPurchasedPartsGroups = lPurchasedPartsGroups;
        }

        /// <summary>
        /// Refresh the datagrid
        /// </summary>
        public void RefreshGrid()
        {
            // The flag wraps the repopulation so CellEndEdit ignores cell changes caused by
            // rebinding.
            m_CurrentlyRefreshing = true;
            PopulateLandedCostGrid();
            m_CurrentlyRefreshing = false;
        }
        
        /// <summary>
        /// Populate the DGV from the given datasource
        /// </summary>
        public void PopulateLandedCostGrid()
        {
            //We do this to make sure that the control has a proper object to bind to, otherwise it will complain (binding to a valid property error)
            //this also gets rid of a lot of complexity (no more need for multiple datagridviews...)
            if (dgvLandedCosts.CurrentRow != null)
            {
                dgvLandedCosts.CurrentCell = dgvLandedCosts[dgvLandedCosts.Columns["TotalCost"].Index, dgvLandedCosts.CurrentRow.Index];
            }


            //Calculate the landed costs... also handles getting the dictionary ready for the next PPG
            m_lLandedCosts = CalculateLandedCosts(m_lLandedCosts, m_lPurchasedPartsGroups);
            //Setup the data in the DGV
            BindingSource oBindingSource = new BindingSource();
            // A new BindingSource over the recalculated list is bound on every refresh, so the
            // rows are rebuilt and their ReadOnly flags and styles must be set again below.
            oBindingSource.DataSource = m_lLandedCosts;
            dgvLandedCosts.DataSource = oBindingSource;  
            
            //Do this to leave the first cell in edit mode (depends on the edit mode also) even though the data cells are disabled
            dgvLandedCosts.CurrentCell = null;

            //Set the styles
            m_dataGridViewCellStyle1.BackColor = SystemColors.Window;
            // The alternate colour comes from the scheduler configuration and is reapplied on each
            // refresh.
            m_dataGridViewCellStyle2.BackColor = m_oConfig.AlternateRowColor;

            dgvLandedCosts.DefaultCellStyle = m_dataGridViewCellStyle1;
            dgvLandedCosts.AlternatingRowsDefaultCellStyle = m_dataGridViewCellStyle2;

            // In the per-group view stripes are toggled for visible rows only, so hidden rows
            // don't break the alternation. In the order-wide view rows keep no style of their own
            // and the grid's AlternatingRowsDefaultCellStyle does the striping.
            bool bUseAltColor = false;
            //Now its up to the datagrid...
            foreach (DataGridViewRow dr in dgvLandedCosts.Rows)
            {
                //Toggle the read only state of the LC
                ToggleReadOnly(dr, !(bool)dr.Cells["Override"].Value);

                //If this is from a library item, check to see if its filter doesn't match the ppg, if so don't show it and move to the next one
                if (m_oPurchasedPartsGroup != null && !LCAppliesToPPG((LandedCost)dr.DataBoundItem, m_oPurchasedPartsGroup))
                {
                    // A hidden row stays in the bound list and has still been priced and spread
                    // over the other groups; only this group's view drops it.
                    dgvLandedCosts.Rows[dr.Index].Visible = false; 
                }
                else if (m_oPurchasedPartsGroup != null) 
                {
                    //Handle grid alternate colors

                    if (bUseAltColor)
                    {
                        dr.DefaultCellStyle = m_dataGridViewCellStyle2;
                    }
                    else
                    {
                        dr.DefaultCellStyle = m_dataGridViewCellStyle1;
                    }
                    
                    // Flipped only after a visible row is styled, so visible rows alternate plain,
                    // alternate, plain.
                    bUseAltColor = !bUseAltColor;

                    //Find the correct PPG in this LCs distributed costs collection
                    LandedCost LC = (LandedCost)dr.DataBoundItem;

                    // For a distributed cost, Total Cost shows this group's share, found by
                    // matching keys with PurchaseLib.CheckIfPPsAreIdentical rather than a
                    // dictionary lookup; if no key matches, the cell keeps the order-wide
                    // CalculatedCost. A not-distributed cost shows 0.
                    if (LC.DistributionMethod != LandedCostDistributionMethod.NotDistributed)
                    {
                        foreach (KeyValuePair<PurchasedPart, decimal> kvp in LC.DistributedCosts)
                        {
                            PurchasedPart oPurchasedPartsGroup = kvp.Key;
                            if (PurchaseLib.CheckIfPPsAreIdentical(m_oPurchasedPartsGroup, oPurchasedPartsGroup, m_oPurchaseOrder.IsStock))
                            {
                                dr.Cells["TotalCost"].Value = kvp.Value;
                                break;
                            }
                        }
                    }
                    else
                    {
                        dr.Cells["TotalCost"].Value = Convert.ToDecimal(0);
                    }
                }
            }

            //Raise an event
            OnLandedCostEdited();

        }

        /// <summary>
        /// Create default LCs based on the selected supplier and any filters (item or type based)
        /// </summary>
        /// <param name="sVendorID"></param>
        /// <returns></returns>
        public List<LandedCost> CreateDefaultLandedCosts(string sVendorID)
        {
            List<LandedCost> lLandedCosts = new List<LandedCost>();
            
            // Templates and filters are fetched once for the vendor; CreateLandedCostFromDataRow
            // picks each template's filters out of the shared filter table by template ID.
            DataTable dtTemplates = m_oDataAccess.GetLandedCostTemplatesThatApply(sVendorID);

            DataTable dtFilters = m_oDataAccess.GetLandedCostTemplateFiltersThatApply(sVendorID);

            LandedCost oLC;

            //Add default LC
            foreach (DataRow dr in dtTemplates.Rows)
            {
                oLC = CreateLandedCostFromDataRow(dr, dtFilters);
                //Set the PurchaseOrderID
                oLC.PurchaseOrderID = m_oPurchaseOrder.PurchaseOrderID.ToString();
                lLandedCosts.Add(oLC);
            }

            // The list is returned, not stored; it reaches the grid only through
            // SetLandedCostList.
            return lLandedCosts;
        }

        /// <summary>
        /// Gets the total landed cost for the given purchased parts group
        /// </summary>
        /// <param name="oPurchasedPartsGroup">PPG that landed costs are needed for</param>
        /// <returns></returns>
        public decimal CalculateTotalForLine(PurchasedPart oPurchasedPartsGroup)
        {
            // Reads the running total left by the last CalculateLandedCosts, so it reflects the
            // most recent refresh. Example: base 10 × quantity 10 × factor 1 = 100, running total
            // 126 after shares of 21 and 5, so the result is 26. A group that matches no entry
            // gets a running total of 0, so the result is minus its base cost.
            decimal fPPGBaseAndLandedCost = GetPPGBaseAndLandedCost(oPurchasedPartsGroup);
            decimal fPPGBaseCost = Convert.ToDecimal(oPurchasedPartsGroup.Cost * oPurchasedPartsGroup.Quantity * oPurchasedPartsGroup.ConversionFactor);
            decimal fPPGLandedCost = fPPGBaseAndLandedCost - fPPGBaseCost;
            return fPPGLandedCost;
        }

        /// <summary>
        /// Get the running total of base and landed cost for the ppg
        /// </summary>
        /// <param name="oPurchasedPartsGroup"></param>
        /// <returns></returns>
        private decimal GetPPGBaseAndLandedCost(PurchasedPart oPurchasedPartsGroup)
        {
            // Scans the whole dictionary with PurchaseLib.CheckIfPPsAreIdentical and the order's
            // IsStock flag instead of a key lookup, so a group counts as present when it matches
            // an entry under that comparison. The first match found while enumerating wins, and no
            // match returns 0.
            decimal fBaseAndLandedCost = new decimal(0);
            foreach (KeyValuePair<PurchasedPart, decimal> kvp in m_dicRunningPPGBaseAndLandedCost)
            {
                PurchasedPart oPPGFromDic = kvp.Key;
                if (PurchaseLib.CheckIfPPsAreIdentical(oPurchasedPartsGroup, oPPGFromDic, m_oPurchaseOrder.IsStock))
                {
                    fBaseAndLandedCost = kvp.Value;
                    break;
                }
            }

            return fBaseAndLandedCost;
        }

        /// <summary>
        /// Calculate the undistributed cost of a landed cost... basically we look at the rate type and calculate the amount it will cost
        /// </summary>
        /// <param name="oLandedCost"></param>
        /// <param name="lPurchasedPartsGroups"></param>
        /// <returns></returns>
        private decimal CalculateUndistributedCost(LandedCost oLandedCost, List<PurchasedPart> lPurchasedPartsGroups)
        {
            decimal fTotalAmount = 0;

            bool bLCAppliesToAtLeastOnePPG = false; //We need to check if a landed cost applies to any PPGs at all before we calculate its total cost

            //Go once and total up all the values we need for the LC total calculation
            m_fBaseAndLandedCostForLC = 0;
            // All five totals are reset because they are fields that CalculateLandedCosts reads
            // right after this call for the same landed cost.
            m_fBaseCostForLC = 0;
            m_fQuantityForLC = 0;
            m_fVolumeForLC = 0;
            m_fWeightForLC = 0;
            foreach (PurchasedPart oPPG in lPurchasedPartsGroups)
            {
                // Only groups passing the cost's filters feed the totals. Base is cost × quantity
                // × conversion factor, and quantity, volume and weight are each scaled by quantity
                // × factor. Example: weight 10, quantity 3, factor 1 gives 30; a second group of
                // weight 20, quantity 2 gives 40, so m_fWeightForLC is 70.
                if (LCAppliesToPPG(oLandedCost, oPPG))
                {
                    // The running total includes shares of costs processed earlier in sort order,
                    // so a BaseAndLandedCost rate compounds on earlier landed costs.
                    decimal fPPGBaseAndLandedCost = GetPPGBaseAndLandedCost(oPPG);
                    m_fBaseAndLandedCostForLC += Convert.ToDecimal(fPPGBaseAndLandedCost);
                    m_fBaseCostForLC += Convert.ToDecimal(oPPG.Cost * oPPG.Quantity * oPPG.ConversionFactor);
                    m_fQuantityForLC += Convert.ToDecimal(oPPG.Quantity * oPPG.ConversionFactor);
                    m_fVolumeForLC += Convert.ToDecimal(oPPG.Volume * oPPG.Quantity * oPPG.ConversionFactor);
                    m_fWeightForLC += Convert.ToDecimal(oPPG.Weight * oPPG.Quantity * oPPG.ConversionFactor);
                    bLCAppliesToAtLeastOnePPG = true;
                }
            }

            // A cost that applies to no group totals 0, even a flat or non-Auto one.
            if (bLCAppliesToAtLeastOnePPG)
            {
                // For Auto, Cost is a rate multiplied by the chosen total: with RateType Weight,
                // rate 0.5 and the 70 above, the total is 35. RateType None uses Cost as a flat
                // amount, and a rate type not listed leaves 0.
                if (oLandedCost.CostType == LandedCostCostType.Auto)
                {
                    switch (oLandedCost.RateType)
                    {
                        case LandedCostRateType.BaseAndLandedCost:
                            fTotalAmount = m_fBaseAndLandedCostForLC * oLandedCost.Cost;
                            break;
                        case LandedCostRateType.BaseCost:
                            fTotalAmount = m_fBaseCostForLC * oLandedCost.Cost;
                            break;
                        case LandedCostRateType.None:
                            fTotalAmount = oLandedCost.Cost;    
                            break;
                        case LandedCostRateType.Quantity:
                            fTotalAmount = m_fQuantityForLC * oLandedCost.Cost;
                            break;
                        case LandedCostRateType.Volume:
                            fTotalAmount = m_fVolumeForLC * oLandedCost.Cost;
                            break;
                        case LandedCostRateType.Weight:
                            fTotalAmount = m_fWeightForLC * oLandedCost.Cost;
                            break;
                    }
                }
                else
                {
                    // Any cost type other than Auto takes Cost as the whole amount, whatever the
                    // rate type.
                    fTotalAmount = oLandedCost.Cost;
                }
            }

            return fTotalAmount;
        }

        /// <summary>
        /// Calculate the amount of the undistributed cost that applies to a given PPG
        /// </summary>
        /// <param name="fUndistributedCost">The undistributed cost of the landed cost</param>
        /// <param name="oLandedCost">The landed cost that we are distributing</param>
        /// <param name="oPurchasedPartsGroup">The PPG we are distributing for</param>
        /// <param name="fTotalCost">Looks confusing from the outside... its the total of the base cost for all the lines</param>
        /// <returns>The amount of the landed cost that applies for the given PPG</returns>
        private decimal CalculateDistributedCost(decimal fUndistributedCost, LandedCost oLandedCost, PurchasedPart oPurchasedPartsGroup, decimal fTotalCost, decimal fTotalBaseAndLandedCost, decimal fTotalQuantity, decimal fTotalVolume, decimal fTotalWeight)
        {
            decimal fDistributedCost = 0;


            decimal fDistributionStat = 0;
            decimal fTotalDistributionStat = 0;
            // Each method pairs this group's own figure with the matching total over all
            // applicable groups. NotDistributed, or any method not listed, leaves both at 0, so
            // the share is 0.
            switch (oLandedCost.DistributionMethod)
            {
                case LandedCostDistributionMethod.BaseAndLandedCost:
                    // Read before CalculateLandedCosts adds this cost's share to the group,
                    // matching how the BaseAndLandedCost total was built from the same running
                    // values.
                    decimal fPPGBaseAndLandedCost = GetPPGBaseAndLandedCost(oPurchasedPartsGroup);
                    fDistributionStat = fPPGBaseAndLandedCost; 
                    fTotalDistributionStat = fTotalBaseAndLandedCost; 
                    break;
                case LandedCostDistributionMethod.BaseCost:
                    fDistributionStat = Convert.ToDecimal(oPurchasedPartsGroup.Cost * oPurchasedPartsGroup.Quantity * oPurchasedPartsGroup.ConversionFactor);
                    fTotalDistributionStat = fTotalCost;
                    break;
                case LandedCostDistributionMethod.Quantity:
                    fDistributionStat = Convert.ToDecimal(oPurchasedPartsGroup.Quantity * oPurchasedPartsGroup.ConversionFactor);
                    fTotalDistributionStat = fTotalQuantity;
                    break;
                case LandedCostDistributionMethod.Volume:
                    fDistributionStat = Convert.ToDecimal(oPurchasedPartsGroup.Volume * oPurchasedPartsGroup.Quantity * oPurchasedPartsGroup.ConversionFactor);
                    fTotalDistributionStat = fTotalVolume;
                    break;
                case LandedCostDistributionMethod.Weight:
                    fDistributionStat = Convert.ToDecimal(oPurchasedPartsGroup.Weight * oPurchasedPartsGroup.Quantity * oPurchasedPartsGroup.ConversionFactor);
                    fTotalDistributionStat = fTotalWeight;
                    break;
            }
            // If either figure is 0 the share is 0, which also avoids dividing by zero. Example:
            // quantities 3 and 2 out of 5 split 35 into 21 and 14. When every group applies, the
            // shares add back up to the undistributed amount, up to decimal rounding.
            if (fTotalDistributionStat != 0 && fDistributionStat != 0)
            {
                fDistributedCost = (fDistributionStat / fTotalDistributionStat) * fUndistributedCost;
            }

            return fDistributedCost;

        }

        /// <summary>
        /// Create and calculate landed costs for a list of PPG
        /// </summary>
        /// <param name="lPurchasedPartsGroups"></param>
        /// <param name="lLandedCosts"></param>
        /// <returns></returns>
        private List<LandedCost> CalculateLandedCosts(List<LandedCost> lLandedCosts, List<PurchasedPart> lPurchasedPartsGroups)
        {
            //Set up the running total of base and landed cost
            m_dicRunningPPGBaseAndLandedCost.Clear();
            // Each group starts at its base cost, cost × quantity × conversion factor, keyed by
            // the group object; shares are added as costs are processed.
            foreach (PurchasedPart oPurchasedPartsGroup in lPurchasedPartsGroups)
            {
                m_dicRunningPPGBaseAndLandedCost[oPurchasedPartsGroup] = Convert.ToDecimal(oPurchasedPartsGroup.Cost * oPurchasedPartsGroup.Quantity * oPurchasedPartsGroup.ConversionFactor);
            }

            //Sort the landed costs by Order Priority
            lLandedCosts.Sort(delegate(LandedCost oLC1, LandedCost oLC2)
            {
                // Equal Order falls back to template ID ascending, and Order -1 (stored for a
                // blank Order cell) goes after everything else. Example: Orders 2, -1, 1 sort to
                // 1, 2, -1. The order matters because base-and-landed rates, distribution and
                // range filters all read totals raised by the costs before it.
                if (oLC1.Order == oLC2.Order)
                {
                    if (oLC1.LandedCostTemplateID > oLC2.LandedCostTemplateID)
                    {
                        return 1;
                    }
                    else if (oLC1.LandedCostTemplateID < oLC2.LandedCostTemplateID)
                    {
                        return -1;
                    }
                    else
                    {
                        return 0;
                    }
                }
                else
                {
                    //Make it so that -1 orders appear at the END of the collection
                    if (oLC1.Order == -1)
                    {
                        return 1;
                    }
                    else if (oLC2.Order == -1)
                    {
                        return -1;
                    }

                    return oLC1.Order.CompareTo(oLC2.Order);
                }
                
            });

            //Calculate the total cost for each LC and distribution based on the given PPGs
            foreach (LandedCost oLandedCost in lLandedCosts)
            {
                // Computed first because it also fills the m_f totals passed to
                // CalculateDistributedCost below.
                decimal fUndistributedTotal = CalculateUndistributedCost(oLandedCost, lPurchasedPartsGroups);

                oLandedCost.CalculatedCost = fUndistributedTotal;
                // Shares from the previous refresh are cleared so the dictionary holds only this
                // run's groups.
                oLandedCost.DistributedCosts.Clear(); //Clear out all the old distributed costs

                if (oLandedCost.DistributionMethod != LandedCostDistributionMethod.NotDistributed)
                {
                    //Distribute the costs
                    foreach (PurchasedPart oPPG in lPurchasedPartsGroups)
                    {
                        // Repeats the filter check made in CalculateUndistributedCost. A group's
                        // running total changes only after its own check, so the same groups
                        // normally pass, and shares are taken against totals built from exactly
                        // those groups.
                        if (LCAppliesToPPG(oLandedCost, oPPG))
                        {
                            decimal fDistributedAmount = CalculateDistributedCost(fUndistributedTotal, oLandedCost, oPPG, m_fBaseCostForLC, m_fBaseAndLandedCostForLC, m_fQuantityForLC, m_fVolumeForLC, m_fWeightForLC);
                            // Adding the share here makes it visible to later costs in the sorted
                            // list and to CalculateTotalForLine.
                            m_dicRunningPPGBaseAndLandedCost[oPPG] += fDistributedAmount;
                            // DistributedCosts is keyed by the group object;
                            // PopulateLandedCostGrid reads it back to show one group's share.
                            oLandedCost.DistributedCosts.Add(oPPG, fDistributedAmount);
                        }
                    }
                }
            }

            //Return it just for tidyness
            return lLandedCosts;
        }
        
        /// <summary>
        /// Every filter must pass, so a cost with no filters applies to every group. Item filters
        /// compare Category, Class or Group; range filters check a figure against bounds; any other
        /// filter type is handled as a per-line group filter.
        /// </summary>
        private bool LCAppliesToPPG(LandedCost oLandedCost, PurchasedPart oPurchasedPartsGroup)
        {
            bool bLCAppliesToPPG = true;

            //We need the PPGs base and landed cost to determine the range stuff
            decimal fPPGBaseAndLandedCost = GetPPGBaseAndLandedCost(oPurchasedPartsGroup);

            // The group's running base-and-landed total is read once before the loop, so a
            // BaseAndLandedCost range sees the shares of costs earlier in the sort order.
            foreach (LandedCostFilter oLCF in oLandedCost.Filters)
            {
                //Is the LC able to deal with this ppg
                if (oLCF.FilterType == LandedCostFilterType.ItemFilter)
                {
                    // Both sides are lowercased before comparing, so "Steel" matches "STEEL". An
                    // item filter type not listed here leaves the cost applying.
                    switch (oLCF.ItemFilterType)
                    {
                        case LandedCostItemFilterType.Category:
                            //Check NAV category here
                            if (oLCF.ItemFilterValue.ToLower() != oPurchasedPartsGroup.Category.ToLower())
                            {
                                bLCAppliesToPPG = false;
                            }
                            break;
                        case LandedCostItemFilterType.Class:
                            //Check NAV class here
                            if (oLCF.ItemFilterValue.ToLower() != oPurchasedPartsGroup.Class.ToLower())
                            {
                                bLCAppliesToPPG = false;
                            }
                            break;
                        case LandedCostItemFilterType.Group:
                            //Check NAV group here
                            if (oLCF.ItemFilterValue.ToLower() != oPurchasedPartsGroup.Group.ToLower())
                            {
                                bLCAppliesToPPG = false;
                            }
                            break;
                    }

                }
                //Range comparisons
                else if (oLCF.FilterType == LandedCostFilterType.Range)
                {
                    switch (oLCF.RangeFilterMethod)
                    {
                        case LandedCostRangeFilterMethod.BaseAndLandedCost:
                            // Both bounds are inclusive and a null bound excludes nothing.
                            // Example: min 100 and max 500 admit a figure of 500 but not 501 or
                            // 99.
                            if ((oLCF.RangeMax < fPPGBaseAndLandedCost && oLCF.RangeMax != null) || (oLCF.RangeMin > fPPGBaseAndLandedCost && oLCF.RangeMin != null))
                            {
                                bLCAppliesToPPG = false;
                            }
                            break;
                        case LandedCostRangeFilterMethod.BaseCost:
                            // The other range methods use the same figures as the rate and
                            // distribution code: base cost, quantity, volume or weight, each
                            // scaled by quantity × conversion factor.
                            if ((oLCF.RangeMax < Convert.ToDecimal(oPurchasedPartsGroup.Cost * oPurchasedPartsGroup.Quantity * oPurchasedPartsGroup.ConversionFactor) && oLCF.RangeMax != null) || (oLCF.RangeMin > Convert.ToDecimal(oPurchasedPartsGroup.Cost * oPurchasedPartsGroup.Quantity * oPurchasedPartsGroup.ConversionFactor) && oLCF.RangeMin != null))
                            {
                                bLCAppliesToPPG = false;
                            }
                            break;
                        case LandedCostRangeFilterMethod.Quantity:
                            if ((oLCF.RangeMax < Convert.ToDecimal(oPurchasedPartsGroup.Quantity * oPurchasedPartsGroup.ConversionFactor) && oLCF.RangeMax != null) || (oLCF.RangeMin > Convert.ToDecimal(oPurchasedPartsGroup.Quantity * oPurchasedPartsGroup.ConversionFactor) && oLCF.RangeMin != null))
                            {
                                bLCAppliesToPPG = false;
                            }
                            break;
                        case LandedCostRangeFilterMethod.Volume:
                            if ((oLCF.RangeMax < Convert.ToDecimal(oPurchasedPartsGroup.Volume * oPurchasedPartsGroup.Quantity * oPurchasedPartsGroup.ConversionFactor) && oLCF.RangeMax != null) || (oLCF.RangeMin > Convert.ToDecimal(oPurchasedPartsGroup.Volume * oPurchasedPartsGroup.Quantity * oPurchasedPartsGroup.ConversionFactor) && oLCF.RangeMin != null))
                            {
                                bLCAppliesToPPG = false;
                            }
                            break;
                        case LandedCostRangeFilterMethod.Weight:
                            if ((oLCF.RangeMax < Convert.ToDecimal(oPurchasedPartsGroup.Weight * oPurchasedPartsGroup.Quantity * oPurchasedPartsGroup.ConversionFactor) && oLCF.RangeMax != null) || (oLCF.RangeMin > Convert.ToDecimal(oPurchasedPartsGroup.Weight * oPurchasedPartsGroup.Quantity * oPurchasedPartsGroup.ConversionFactor) && oLCF.RangeMin != null))
                            {
                                bLCAppliesToPPG = false;
                            }
                            break;
                    }
                }
                //Per Line comparison
                else 
                {
                    // This branch assigns rather than ANDs, which still combines filters correctly
                    // because the loop breaks on the first false, so the flag is true on entry. A
                    // missing group admits only when the filter is exclusive; an inclusive filter
                    // admits only the matching group, an exclusive one every group but it.
                    if (oLCF.PPGFilter == null)
                    {
                        bLCAppliesToPPG = !oLCF.PPGFilterInclusive;
                    }
                    else if (oLCF.PPGFilterInclusive)
                    {
                        bLCAppliesToPPG = PurchaseLib.CheckIfPPsAreIdentical(oLCF.PPGFilter, oPurchasedPartsGroup, this.m_oPurchaseOrder.IsStock);
                    }
                    else
                    {
                        bLCAppliesToPPG = !PurchaseLib.CheckIfPPsAreIdentical(oLCF.PPGFilter, oPurchasedPartsGroup, this.m_oPurchaseOrder.IsStock);
                    }
                }

                //If its failed one of the filters, don't check anymore...
                if (!bLCAppliesToPPG)
                {
                    break;
                }
            }

            return bLCAppliesToPPG;
        }

#region Event Handling
        private void dgvLandedCosts_CellContentClick(object sender, DataGridViewCellEventArgs e)
        {
            // Handles the Filters button and the Override check box by column. A refresh follows
            // the Filters dialog so that any changed filters reprice every cost.
            if (dgvLandedCosts.CurrentCell.ColumnIndex == dgvLandedCosts.Columns.IndexOf(dgvLandedCosts.Columns["Filters"]))
            {
                //This will only ever be true if the grid is being used to display a LC from the item masterpage
                if ((bool)dgvLandedCosts.CurrentRow.Cells["Override"].Value)
                {
                    LandedCost oLandedCost = (LandedCost)dgvLandedCosts.CurrentRow.DataBoundItem;

                    FormLandedCostFilters oFormLandedCostFilters = new FormLandedCostFilters();
                    oFormLandedCostFilters.Initialize(m_oDataAccess, m_oAppObject, m_oIcon, oLandedCost.Filters);
                    // ShowDialog blocks until the dialog closes, and the form is disposed before
                    // recalculating.
                    oFormLandedCostFilters.ShowDialog();
                    oFormLandedCostFilters.Dispose();
                    oFormLandedCostFilters = null;

                    RefreshGrid();
                }
            }
            else if (dgvLandedCosts.CurrentCell.ColumnIndex == dgvLandedCosts.Columns.IndexOf(dgvLandedCosts.Columns["Override"]))
            {
                //Check to see if a vendor has been chosen first... (checked both ways since selection seems to only work manually now)
                
                if (m_oPurchaseOrder.VendorID != "0" && (m_oPurchaseOrder.VendorID != Guid.Empty.ToString()))
                {
                    //Toggle the read only state of the LC
                    ToggleReadOnly(dgvLandedCosts.CurrentRow, !(bool)dgvLandedCosts.CurrentCell.EditedFormattedValue);

                    // EditedFormattedValue is read because, during a content click, the check
                    // box's new state is not yet committed to Value.
                    if (!(bool)dgvLandedCosts.CurrentCell.EditedFormattedValue) //The new value for override is false, so revert to the template
                    {                        
                        // Clearing Override reloads the row's template by its template number,
                        // keeps it in the row's Tag, and resets the cells to its values, with
                        // enums as ints. If no template row comes back, the edited values stay.
                        int iTemplateID = (int)dgvLandedCosts.CurrentRow.Cells["TemplateNumber"].Value;
                        DataTable dtTemplate = m_oDataAccess.GetLandedCostTemplateByTemplateID((int)iTemplateID);
                        if (dtTemplate.Rows.Count > 0)
                        {
                            DataTable dtTemplateFilters = m_oDataAccess.GetLandedCostTemplateFiltersByTemplateID((int)iTemplateID);

                            LandedCost oLandedCost = CreateLandedCostFromDataRow(dtTemplate.Rows[0], dtTemplateFilters);
                            dgvLandedCosts.CurrentRow.Tag = oLandedCost; //Save off the 'real' LC (the user can always revert to it)

                            dgvLandedCosts.CurrentRow.Cells["DistributionMethod"].Value = (int)oLandedCost.DistributionMethod;
                            dgvLandedCosts.CurrentRow.Cells["CostType"].Value = (int)oLandedCost.CostType;
                            dgvLandedCosts.CurrentRow.Cells["Rate"].Value = oLandedCost.Cost;
                            dgvLandedCosts.CurrentRow.Cells["RateType"].Value =  (int)oLandedCost.RateType;
                            dgvLandedCosts.CurrentRow.Cells["Order"].Value = oLandedCost.Order;
                            dgvLandedCosts.CurrentRow.Cells["Name"].Value = oLandedCost.Name;
                            dgvLandedCosts.CurrentRow.Cells["Description"].Value = oLandedCost.Description;

                            dgvLandedCosts.CurrentRow.Cells["Override"].Value = false;
                        }
                    }
                }
                else
                {
                    // Without a vendor, the check box is cleared and the override refused; a
                    // VendorID of "0" or the empty Guid string both count as no vendor.
                    dgvLandedCosts.CurrentRow.Cells["Override"].Value = false;
                    MessageBox.Show("Please select a vendor first.", "Purchase Order");                    
                }
            }
        }

        private void dgvLandedCosts_CellClick(object sender, DataGridViewCellEventArgs e)
        {
            // Returns when no row is current, since every test below reads the current row.
            if (dgvLandedCosts.CurrentRow == null)
            {
                return;
            }
            //Handle this here so that the cell can go straight in to edit mode - otherwise it would be disabled
            if ((bool)dgvLandedCosts.CurrentRow.Cells["Override"].Value && dgvLandedCosts.CurrentCell.ColumnIndex == dgvLandedCosts.Columns.IndexOf(dgvLandedCosts.Columns["RateType"]))
            {
                // For an overridden row, a click on Per opens it only when Cost Type is Auto;
                // otherwise Per is forced to None and locked with a tooltip. ToggleReadOnly and
                // CellEndEdit apply the same rule.
                if (dgvLandedCosts.CurrentRow.Cells["CostType"].Value != null && dgvLandedCosts.CurrentRow.Cells["CostType"].Value != DBNull.Value && (int)dgvLandedCosts.CurrentRow.Cells["CostType"].Value == (int)LandedCostCostType.Auto)
                {
                    dgvLandedCosts.CurrentRow.Cells["RateType"].ReadOnly = false;
                    dgvLandedCosts.CurrentRow.Cells["RateType"].ToolTipText = "";
                }
                else
                {
                    dgvLandedCosts.CurrentRow.Cells["RateType"].Value = LandedCostRateType.None;
                    dgvLandedCosts.CurrentRow.Cells["RateType"].ReadOnly = true;
                    dgvLandedCosts.CurrentRow.Cells["RateType"].ToolTipText = "This field is only available when the cost type is Auto";
                }
            }
            else if (!(bool)dgvLandedCosts.CurrentRow.Cells["Override"].Value && dgvLandedCosts.CurrentCell.ColumnIndex == dgvLandedCosts.Columns["Rate"].Index)
            {
                // For a row that isn't overridden, Rate opens for editing only when Cost Type is
                // Manual.
                dgvLandedCosts.CurrentRow.Cells["Rate"].ReadOnly = !((int)dgvLandedCosts.CurrentRow.Cells["CostType"].Value == (int)LandedCostCostType.Manual);
            }

        }

        private void dgvLandedCosts_CellEndEdit(object sender, DataGridViewCellEventArgs e)
        {
            // After a Cost Type edit, Per is reset by the same Auto-only rule; a null or DBNull
            // Cost Type is treated as Auto.
            if (dgvLandedCosts.CurrentCell.ColumnIndex == dgvLandedCosts.Columns.IndexOf(dgvLandedCosts.Columns["CostType"]))
            {
                if (dgvLandedCosts.CurrentCell.Value == null || dgvLandedCosts.CurrentCell.Value == DBNull.Value || (int)dgvLandedCosts.CurrentCell.Value == (int)LandedCostCostType.Auto)
                {
                    dgvLandedCosts.CurrentRow.Cells["RateType"].ReadOnly = false;
                    dgvLandedCosts.CurrentRow.Cells["RateType"].ToolTipText = "";
                }
                else
                {
                    dgvLandedCosts.CurrentRow.Cells["RateType"].Value = LandedCostRateType.None;
                    dgvLandedCosts.CurrentRow.Cells["RateType"].ReadOnly = true;
                    dgvLandedCosts.CurrentRow.Cells["RateType"].ToolTipText = "This field is only available when the cost type is Auto";
                }
            }

            // Change tracking for the five pricing columns: the row turns yellow when the
            // committed text differs from what CellEnter captured. Read-only cells and changes
            // made during a refresh are skipped.
            if (e.ColumnIndex == dgvLandedCosts.Columns["Rate"].Index || e.ColumnIndex == dgvLandedCosts.Columns["RateType"].Index || e.ColumnIndex == dgvLandedCosts.Columns["CostType"].Index || e.ColumnIndex == dgvLandedCosts.Columns["DistributionMethod"].Index || e.ColumnIndex == dgvLandedCosts.Columns["Order"].Index)
            {
                //Check for changed values
                if (!dgvLandedCosts[e.ColumnIndex, e.RowIndex].ReadOnly && !m_CurrentlyRefreshing)
                {
                    if (m_sValueOnEnter != dgvLandedCosts[e.ColumnIndex, e.RowIndex].Value.ToString())
                    {
                        m_sValueOnEnter = ""; //Reset for next edit
                        dgvLandedCosts.Rows[e.RowIndex].DefaultCellStyle.BackColor = Color.Yellow;
                    }
                }
            }
        }

        /// <summary>
        /// Delete the selected landed cost
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        private void tsbDeleteLandedCost_Click(object sender, EventArgs e)
        {
            if (dgvLandedCosts.CurrentRow != null && dgvLandedCosts.CurrentRow.Index > -1)
            {
                // In the order-wide view the row is removed from the grid. In the per-group view
                // the cost stays for other groups and is only excluded from this one by an
                // exclusive group filter, so after the refresh its row is hidden here and this
                // group gets no share.
                if (m_oPurchasedPartsGroup == null) //Standard
                {
                    dgvLandedCosts.Rows.Remove(dgvLandedCosts.CurrentRow);
                }
                else //Specific PPG
                {
                    //Exclude the ppg in the grid from this landed cost
                    LandedCostFilter oLCF = new LandedCostFilter();
                    oLCF.Name = m_oPurchasedPartsGroup.PartNumber;
                    oLCF.FilterType = LandedCostFilterType.PurchasedPartsGroup;
                    oLCF.PPGFilterInclusive = false;
                    oLCF.PPGFilter = (PurchasedPart)m_oPurchasedPartsGroup.Clone();

                    LandedCost oLandedCost = (LandedCost)dgvLandedCosts.CurrentRow.DataBoundItem;
                    oLandedCost.Filters.Add(oLCF);
                }
                //We need to refresh the grid items constantly since they are bound to the original data and depend on the Tag to indicate if the LCs match...
                RefreshGrid();                
            }
                
        }

        private void tsbAddLandedCost_Click(object sender, EventArgs e)
        {
            FormLandedCostTemplateChooser oFormLandedCostTemplateChooser = new FormLandedCostTemplateChooser();
            oFormLandedCostTemplateChooser.Initialize(m_oDataAccess, m_oAppObject, m_oIcon);
            oFormLandedCostTemplateChooser.ShowDialog();
            DialogResult dr = oFormLandedCostTemplateChooser.DialogResult;

            // Nothing changes unless the template chooser closes with OK.
            if (dr == DialogResult.OK)
            {
                DataRow dRow = oFormLandedCostTemplateChooser.SelectedTemplateRow;                
                // Filters are fetched for the chosen template ID, which the direct cast needs to
                // be an int column.
                DataTable dtTemplateFilters = m_oDataAccess.GetLandedCostTemplateFiltersByTemplateID((int)dRow["LandedCostTemplateID"]);
                LandedCost oLandedCost = CreateLandedCostFromDataRow(dRow, dtTemplateFilters);
                oLandedCost.PurchaseOrderID = m_oPurchaseOrder.PurchaseOrderID.ToString();

                if (m_oPurchasedPartsGroup != null)
                {
                    // In the per-group view the new cost is not distributed, and an inclusive
                    // group filter ties it to this group, so LCAppliesToPPG admits only groups
                    // matching this one.
                    oLandedCost.DistributionMethod = LandedCostDistributionMethod.NotDistributed;

                    //Assign item number
                    LandedCostFilter oLCF = new LandedCostFilter();
                    oLCF.Name = m_oPurchasedPartsGroup.PartNumber;
                    oLCF.FilterType = LandedCostFilterType.PurchasedPartsGroup;
                    oLCF.PPGFilterInclusive = true;
                    oLCF.PPGFilter = (PurchasedPart)m_oPurchasedPartsGroup.Clone();

                    oLandedCost.Filters.Add(oLCF);
                }

                // Appended to the shared list; RefreshGrid then recalculates and rebinds so the
                // new row appears.
                m_lLandedCosts.Add(oLandedCost);
                    
                RefreshGrid();


            }

            // The chooser is disposed after OK or cancel, once its selected row has been used.
            oFormLandedCostTemplateChooser.Dispose();
            oFormLandedCostTemplateChooser = null;
        }

        private void tsbRefresh_Click(object sender, EventArgs e)
        {
            RefreshGrid();
        }

        /// <summary>
        /// Only called on cells that can be edited
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        private void dgvLandedCosts_CellValidating(object sender, DataGridViewCellValidatingEventArgs e)
        {
            // Validation covers every column of an overridden row, and Rate alone when the row
            // isn't overridden but its cost type is Manual; other cells pass unchecked.
            if ((bool)dgvLandedCosts.Rows[e.RowIndex].Cells["Override"].Value || (e.ColumnIndex == dgvLandedCosts.Columns["Rate"].Index && (int)dgvLandedCosts.Rows[e.RowIndex].Cells["CostType"].Value == (int)LandedCostCostType.Manual))
            {
                if (e.ColumnIndex == dgvLandedCosts.Columns["Rate"].Index)
                {
                    string sValue = e.FormattedValue.ToString();

                    // One leading $ is allowed: for "$12.50" the text after it is checked by
                    // LandedCostLib.IsNumeric, and "12.50" is checked whole. Cancelling keeps the
                    // cell in edit mode.
                    if ((sValue.StartsWith("$") && !LandedCostLib.IsNumeric(sValue.Substring(1))) || (!sValue.StartsWith("$") && !LandedCostLib.IsNumeric(sValue)))
                    {
                        MessageBox.Show("Rate values must be numeric", "Landed Cost Error", MessageBoxButtons.OK, MessageBoxIcon.Error);
                        e.Cancel = true;
                        return;
                    }
                    
                }
                else if(e.ColumnIndex == dgvLandedCosts.Columns["Name"].Index)
                {
                    // Name and Description must be non-empty. The text isn't trimmed, so a single
                    // space passes.
                    if (e.FormattedValue.ToString().Length == 0)
                    {
                        MessageBox.Show("Please enter a name for each landed cost", "Landed Cost Error", MessageBoxButtons.OK, MessageBoxIcon.Error);
                        e.Cancel = true;
                        return;
                    }
                    
                }
                else if (e.ColumnIndex == dgvLandedCosts.Columns["Description"].Index)
                {
                    if (e.FormattedValue.ToString().Length == 0)
                    {
                        MessageBox.Show("Please enter a description for each landed cost", "Landed Cost Error", MessageBoxButtons.OK, MessageBoxIcon.Error);
                        e.Cancel = true;
                        return;
                    }                
                }
                else if(e.ColumnIndex == dgvLandedCosts.Columns["Order"].Index)
                {
                    //Blank is ok
                    string sValue = e.FormattedValue.ToString();
                    int iNum = 0;
                    // A blank Order is stored as -1, which the sort puts last and the column's
                    // "##;''" format shows as blank again.
                    if (sValue == "")
                    {
                        dgvLandedCosts[e.ColumnIndex, e.RowIndex].Value = -1;
                        return; 
                    }

                    // Otherwise only integers of 1 or more pass: "0", "-2" and "1.5" are rejected,
                    // "3" is accepted.
                    if (!int.TryParse(sValue, out iNum) || iNum < 1)
                    {
                        MessageBox.Show("Order values must be positive integers (leave blank for no order)", "Landed Cost Error", MessageBoxButtons.OK, MessageBoxIcon.Error);
                        e.Cancel = true;
                    }
                }
            }
        }

        private void dgvLandedCosts_CellEnter(object sender, DataGridViewCellEventArgs e)
        {
            
            // Captures the starting text of an editable pricing cell for CellEndEdit to compare
            // against.
            if (e.ColumnIndex == dgvLandedCosts.Columns["Rate"].Index || e.ColumnIndex == dgvLandedCosts.Columns["RateType"].Index || e.ColumnIndex == dgvLandedCosts.Columns["CostType"].Index || e.ColumnIndex == dgvLandedCosts.Columns["DistributionMethod"].Index || e.ColumnIndex == dgvLandedCosts.Columns["Order"].Index)
            {
                if (!dgvLandedCosts[e.ColumnIndex, e.RowIndex].ReadOnly)
                {
                    m_sValueOnEnter = dgvLandedCosts[e.ColumnIndex, e.RowIndex].Value.ToString();
                }
            }

            if(e.ColumnIndex == dgvLandedCosts.Columns["CostType"].Index || e.ColumnIndex == dgvLandedCosts.Columns["RateType"].Index || e.ColumnIndex == dgvLandedCosts.Columns["DistributionMethod"].Index)
            {
                // An editable combo cell holding DBNull is set to 0 on entry, so leaving it
                // without choosing still commits a value; 0 is taken as each enum's default.
                if (!dgvLandedCosts[e.ColumnIndex, e.RowIndex].ReadOnly && dgvLandedCosts[e.ColumnIndex, e.RowIndex].Value == DBNull.Value)
                {
                    //Make it so they don't have to select an item for it to take
                    dgvLandedCosts[e.ColumnIndex, e.RowIndex].Value = 0; //Value is the default on all the comboboxes
                }
            }
            
        }
#endregion

#region Helper Methods
        /// <summary>
        /// Copies each template column that holds a value and leaves the LandedCost defaults for
        /// null or DBNull ones. The direct casts need int-typed columns for the enums, the template
        /// ID and the order.
        /// </summary>
        private LandedCost CreateLandedCostFromDataRow(DataRow dr, DataTable dtFilters)
        {
            LandedCost oLandedCost = new LandedCost();

            //Load up the values from the datarow
            if (dr["Cost"] != null && dr["Cost"] != DBNull.Value)
            {
                oLandedCost.Cost = System.Convert.ToDecimal(dr["Cost"]);
            }

            if (dr["CostType"] != null && dr["CostType"] != DBNull.Value)
            {
                oLandedCost.CostType = (LandedCostCostType)dr["CostType"];
            }
            if (dr["Description"] != null && dr["Description"] != DBNull.Value)
            {
                oLandedCost.Description = dr["Description"].ToString();
            }
            if (dr["DistributionMethod"] != null && dr["DistributionMethod"] != DBNull.Value)
            {
                oLandedCost.DistributionMethod = (LandedCostDistributionMethod)dr["DistributionMethod"];
            }
            if (dr["LandedCostTemplateID"] != null && dr["LandedCostTemplateID"] != DBNull.Value)
            {
                oLandedCost.LandedCostTemplateID = (int)dr["LandedCostTemplateID"];
            }
            if (dr["Name"] != null && dr["Name"] != DBNull.Value)
            {
                oLandedCost.Name = dr["Name"].ToString();
            }
            if (dr["LandedCostOrder"] != null && dr["LandedCostOrder"] != DBNull.Value)
            {
                oLandedCost.Order = (int)dr["LandedCostOrder"];
            }
            if (dr["RateType"] != null && dr["RateType"] != DBNull.Value)
            {
                oLandedCost.RateType = (LandedCostRateType)dr["RateType"];
            }

            //Do the Filters...
            List<LandedCostFilter> lLCFilters = new List<LandedCostFilter>();
            // The filter table can hold filters for many templates, as it does in
            // CreateDefaultLandedCosts; only rows whose template ID equals this cost's are taken.
            foreach (DataRow drF in dtFilters.Rows)
            {
                if (drF["LandedCostTemplateID"] != null && drF["LandedCostTemplateID"] != DBNull.Value && (int)drF["LandedCostTemplateID"] == oLandedCost.LandedCostTemplateID)
                {
                    LandedCostFilter oLCFilter = new LandedCostFilter();
                    // Read from the template row, which by the test above equals the filter row's
                    // template ID.
                    oLCFilter.LandedCostTemplateID = (int)dr["LandedCostTemplateID"];
                    if (drF["Name"] != null && drF["Name"] != DBNull.Value)
                    {
                        oLCFilter.Name = drF["Name"].ToString();
                    }
                    if (drF["FilterType"] != null && drF["FilterType"] != DBNull.Value)
                    {
                        oLCFilter.FilterType = (LandedCostFilterType)drF["FilterType"];
                    }
                    if (drF["ItemFilterType"] != null && drF["ItemFilterType"] != DBNull.Value)
                    {
                        oLCFilter.ItemFilterType = (LandedCostItemFilterType)drF["ItemFilterType"];
                    }
                    if (drF["ItemFilterValue"] != null && drF["ItemFilterValue"] != DBNull.Value)
                    {
                        oLCFilter.ItemFilterValue = drF["ItemFilterValue"].ToString();
                    }
                    if (drF["RangeFilterMethod"] != null && drF["RangeFilterMethod"] != DBNull.Value)
                    {
                        oLCFilter.RangeFilterMethod = (LandedCostRangeFilterMethod)drF["RangeFilterMethod"];
                    }
                    if (drF["RangeMin"] != null && drF["RangeMin"] != DBNull.Value)
                    {
                        oLCFilter.RangeMin = Convert.ToDecimal(drF["RangeMin"]);
                    }
                    if (drF["RangeMax"] != null && drF["RangeMax"] != DBNull.Value)
                    {
                        oLCFilter.RangeMax = Convert.ToDecimal(drF["RangeMax"]);
                    }

                    //other filter types don't need to be populated

                    //Add the filter to the collection
                    lLCFilters.Add(oLCFilter);

                }

            }

            //Set up the collection of filters on the new LC
            oLandedCost.Filters = lLCFilters;

            return oLandedCost;
                   
        }

        /// <summary>
        /// Creates every column the handlers look up by name. All editable columns start read-only,
        /// and ToggleReadOnly opens them per row on each refresh.
        /// </summary>
        private void SetupLandedCostDGVColumns()
        {
            //Boolean override (edits by hand)
            DataGridViewCheckBoxColumn dgvcbOverride = new DataGridViewCheckBoxColumn();
            dgvcbOverride.Name = "Override";
            dgvcbOverride.HeaderText = "Override";
            // Bound to the cost's Overridden property; its bool value drives ToggleReadOnly and
            // the click and validation handlers.
            dgvcbOverride.DataPropertyName = "Overridden";
            dgvLandedCosts.Columns.Add(dgvcbOverride);
            dgvLandedCosts.Columns["Override"].Width = 50;

            //The CalculatedTotalCost property must be read only (not able to be edited)
            dgvLandedCosts.Columns.Add("TotalCost", "Total Cost");
            dgvLandedCosts.Columns["TotalCost"].DataPropertyName = "CalculatedCost";
            dgvLandedCosts.Columns["TotalCost"].ValueType = typeof(string);
            dgvLandedCosts.Columns["TotalCost"].Width = 50;
            dgvLandedCosts.Columns["TotalCost"].ReadOnly = true;
            dgvLandedCosts.Columns["TotalCost"].DefaultCellStyle.Format = "c";

            Dictionary<LandedCostCostType, string> enumDictionary = new Dictionary<LandedCostCostType, string>();
            // Combo items come from a dictionary mapping each enum value to
            // LandedCostLib.GetEnumDescription. With ValueMember Key the cell holds the enum value
            // while the description is shown; the Per and Distribution Method columns below repeat
            // this pattern.
            foreach (LandedCostCostType l in Enum.GetValues(typeof(LandedCostCostType)))
            {

                enumDictionary[l] = LandedCostLib.GetEnumDescription(l);
            }

            DataGridViewComboBoxColumn dgvcbLCCostType = new DataGridViewComboBoxColumn();
            dgvcbLCCostType.DataSource = new BindingSource(enumDictionary, null);
            dgvcbLCCostType.DisplayMember = "Value";
            dgvcbLCCostType.ValueMember = "Key";
            dgvcbLCCostType.Name = "CostType";
            dgvcbLCCostType.HeaderText = "Cost Type";
            dgvcbLCCostType.DataPropertyName = "CostType";

            dgvLandedCosts.Columns.Add(dgvcbLCCostType);
            dgvLandedCosts.Columns["CostType"].Width = 100;
            dgvLandedCosts.Columns["CostType"].ReadOnly = true;

            //Manual or calculated value
            dgvLandedCosts.Columns.Add("Rate", "Rate");
            dgvLandedCosts.Columns["Rate"].DataPropertyName = "Cost";
            dgvLandedCosts.Columns["Rate"].ValueType = typeof(string);
            dgvLandedCosts.Columns["Rate"].Width = 50;
            dgvLandedCosts.Columns["Rate"].ReadOnly = true;
            //Force the column to display a currency format
            dgvLandedCosts.Columns["Rate"].DefaultCellStyle.Format = "c";

            //Rate's rate type... if the cost is 'Auto', then this is editable
            Dictionary<LandedCostRateType, string> enumDictionary2 = new Dictionary<LandedCostRateType,string>();
            foreach (LandedCostRateType l in Enum.GetValues(typeof(LandedCostRateType)))
            {

                enumDictionary2[l] = LandedCostLib.GetEnumDescription(l);
            }

            DataGridViewComboBoxColumn dgvcbLCRateType = new DataGridViewComboBoxColumn();
            dgvcbLCRateType.DataSource = new BindingSource(enumDictionary2, null);
            dgvcbLCRateType.DisplayMember = "Value";
            dgvcbLCRateType.ValueMember = "Key";
            dgvcbLCRateType.Name = "RateType";
            dgvcbLCRateType.HeaderText = "Per";
            dgvcbLCRateType.DataPropertyName = "RateType";

            dgvLandedCosts.Columns.Add(dgvcbLCRateType);
            dgvLandedCosts.Columns["RateType"].Width = 100;
            dgvLandedCosts.Columns["RateType"].ReadOnly = true;

            //LC distribution method
            Dictionary<LandedCostDistributionMethod, string> enumDictionary1 = new Dictionary<LandedCostDistributionMethod, string>();
            foreach (LandedCostDistributionMethod l in Enum.GetValues(typeof(LandedCostDistributionMethod)))
            {

                enumDictionary1[l] = LandedCostLib.GetEnumDescription(l);
            }

            DataGridViewComboBoxColumn dgvcbLCDistributionMethod = new DataGridViewComboBoxColumn();
            dgvcbLCDistributionMethod.DataSource = new BindingSource(enumDictionary1, null);
            dgvcbLCDistributionMethod.DisplayMember = "Value";
            dgvcbLCDistributionMethod.ValueMember = "Key";
            dgvcbLCDistributionMethod.Name = "DistributionMethod";
            dgvcbLCDistributionMethod.HeaderText = "Distribution Method";
            dgvcbLCDistributionMethod.DataPropertyName = "DistributionMethod";

            dgvLandedCosts.Columns.Add(dgvcbLCDistributionMethod);
            dgvLandedCosts.Columns["DistributionMethod"].Width = 100;
            dgvLandedCosts.Columns["DistributionMethod"].ReadOnly = true;

            //Priorty in the order its calculated
            dgvLandedCosts.Columns.Add("Order", "Order");
            dgvLandedCosts.Columns["Order"].DataPropertyName = "Order";
            dgvLandedCosts.Columns["Order"].ValueType = typeof(string);
            dgvLandedCosts.Columns["Order"].Width = 50;
            dgvLandedCosts.Columns["Order"].ReadOnly = true;
            // Positive orders print as digits; the negative section is empty, so -1 (no order)
            // shows blank.
            dgvLandedCosts.Columns["Order"].DefaultCellStyle.Format = "##;''";
            
            //Template # - for reference only
            dgvLandedCosts.Columns.Add("TemplateNumber", "Template #");
            dgvLandedCosts.Columns["TemplateNumber"].DataPropertyName = "LandedCostTemplateID";
            dgvLandedCosts.Columns["TemplateNumber"].Width = 75;
            // Shown for reference, but the Override revert reads it to reload the template.
            dgvLandedCosts.Columns["TemplateNumber"].ReadOnly = true;

            //Name of the LC ie. Freight, Surcharge, Import Fee
            dgvLandedCosts.Columns.Add("Name", "Name");
            dgvLandedCosts.Columns["Name"].DataPropertyName = "Name";
            dgvLandedCosts.Columns["Name"].Width = 100;
            dgvLandedCosts.Columns["Name"].ReadOnly = true;

            //Description of the landed cost
            dgvLandedCosts.Columns.Add("Description", "Description");
            dgvLandedCosts.Columns["Description"].DataPropertyName = "Description";
            dgvLandedCosts.Columns["Description"].AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill;
            dgvLandedCosts.Columns["Description"].ReadOnly = true;

            //Button to see the filters for the LC
            DataGridViewButtonColumn dgvbcViewFilters = new DataGridViewButtonColumn();
            dgvbcViewFilters.HeaderText = "Filters";
            dgvbcViewFilters.Name = "Filters";
            dgvbcViewFilters.Text = "Filters...";
            // Shows "Filters..." on every row's button rather than a bound value.
            dgvbcViewFilters.UseColumnTextForButtonValue = true;

            dgvLandedCosts.Columns.Add(dgvbcViewFilters);
            dgvLandedCosts.Columns["Filters"].Width = 75;
        }

        /// <summary>
        /// ReadOnly true locks a row's cost fields for a row that isn't overridden; false opens
        /// them for an overridden row.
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

            // A row that isn't overridden still allows Rate when its cost type is Manual; an
            // overridden row allows Per only when the cost type is Auto, and shows a tooltip when
            // Per is locked.
            if (ReadOnly)
            {
                //Only if the cost type is manual... otherwise it uses NAV to calculate
                dr.Cells["Rate"].ReadOnly = !((LandedCostCostType)dr.Cells["CostType"].Value == LandedCostCostType.Manual);
            }
            else
            {
                dr.Cells["RateType"].ReadOnly = !((LandedCostCostType)dr.Cells["CostType"].Value == LandedCostCostType.Auto);
                
                //Make it so that you can't select this if the LC isn't the type of Auto
                if (dr.Cells["RateType"].ReadOnly)
                {
                    dr.Cells["RateType"].ToolTipText = "This field is only available when the cost type is Auto";
                }
                else
                {
                    dr.Cells["RateType"].ToolTipText = "";
                }
            }
        }
        #endregion

        #region Events
        public delegate void LandedCostEditedHandler();
        #region Event Details
        [Description("Fires when a Landed Cost has been edited")]
        [Category("Action")]
        #endregion
        public event LandedCostEditedHandler LandedCostEdited;

        /// <summary>
        /// Raised at the end of every PopulateLandedCostGrid, so listeners hear of each
        /// recalculation, not only of user edits.
        /// </summary>
        protected virtual void OnLandedCostEdited()
        {
            // if there is any code that is listening to our event run it
            if (LandedCostEdited != null)
                LandedCostEdited();
        }
        #endregion
    }
}
