/*
 * Reads a purchase order's landed costs and replaces them through BaseDataAccess stored
 * procedures. GetLandedCosts takes the first result table as cost rows and an optional second
 * table as filter rows, which LandedCostLib.CreateLandedCostFromDataRow matches to each cost by
 * template ID. SaveLandedCosts deletes the order's costs before inserting each given one, so a
 * save writes the whole set.
 */
using System.Linq;
using System.Collections.Generic;
using System.Data;
using TormeVex.Purchasing;

namespace ZALDETIA.SchedulerNET
{
    /// <summary>The landed costs of purchase orders, read and saved through the scheduler data access.</summary>
    public class LandedCostDataAccess
    {
        private readonly BaseDataAccess m_oDA;

        public LandedCostDataAccess(BaseDataAccess DataAccess)
        {
            m_oDA = DataAccess;
        }

        /// <summary>The purchase order's landed costs with their filters.</summary>
        public List<LandedCost> GetLandedCosts(int PurchaseOrderID)
        {
            DataSet data = m_oDA.RunQuerySet("GetLandedCosts", "@PurchaseOrderID", PurchaseOrderID);
            List<LandedCost> costs = new List<LandedCost>();
            // An empty result set gives an empty list rather than null.
            if (data.Tables.Count == 0)
                return costs;
            // With no second table, each cost is built with no filters.
            DataTable filters = data.Tables.Count > 1 ? data.Tables[1] : null;
            foreach (DataRow row in data.Tables[0].Rows)
            {
                LandedCost cost = LandedCostLib.CreateLandedCostFromDataRow(row, filters);
                // Set from the argument, so each cost carries this order ID whatever the row held.
                cost.PurchaseOrderID = PurchaseOrderID;
                costs.Add(cost);
            }
            return costs;
        }

        public void SaveLandedCosts(IEnumerable<LandedCost> LandedCosts, int PurchaseOrderID)
        {
            // Deleting first makes the save a full replace: a cost left out of LandedCosts is
            // removed, and an empty list clears the order.
            m_oDA.RunExecute("DeleteLandedCosts", "@PurchaseOrderID", PurchaseOrderID);
            foreach (LandedCost cost in LandedCosts)
            {
                // Enums are sent as ints, and filters without a PPGFilter are dropped; groups 3
                // and 7 give "3,7", and none give an empty string.
                m_oDA.RunExecute("SaveLandedCost", "@PurchaseOrderID", PurchaseOrderID, "@LandedCostTemplateID", cost.LandedCostTemplateID,
                    "@Name", cost.Name, "@Description", cost.Description, "@Cost", cost.Cost, "@CostType", (int)cost.CostType,
                    "@RateType", (int)cost.RateType, "@DistributionMethod", (int)cost.DistributionMethod, "@Order", cost.Order,
                    "@PPGFilterIDs", string.Join(",", cost.Filters.Where(f => f.PPGFilter != null).Select(f => f.PPGFilter.PurchasedPartsGroupID)));
            }
        }
    }
}
