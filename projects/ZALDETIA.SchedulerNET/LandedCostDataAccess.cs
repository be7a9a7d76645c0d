using System.Collections.Generic;
using System.Data;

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

        /// <summary>The purchase order's landed costs with their filters, the filters matched to the parts.</summary>
        public List<LandedCost> GetLandedCosts(string PurchaseOrderID, List<PurchasedPart> Parts)
        {
            DataSet data = m_oDA.RunQuerySet("GetLandedCosts", "@PurchaseOrderID", PurchaseOrderID);
            List<LandedCost> costs = new List<LandedCost>();
            if (data.Tables.Count == 0)
                return costs;
            DataTable filters = data.Tables.Count > 1 ? data.Tables[1] : null;
            foreach (DataRow row in data.Tables[0].Rows)
            {
                LandedCost cost = LandedCostLib.CreateLandedCostFromDataRow(row, filters);
                cost.PurchaseOrderID = PurchaseOrderID;
                costs.Add(cost);
            }
            return costs;
        }

        public void SaveLandedCosts(List<LandedCost> LandedCosts, string PurchaseOrderID)
        {
            m_oDA.RunExecute("DeleteLandedCosts", "@PurchaseOrderID", PurchaseOrderID);
            foreach (LandedCost cost in LandedCosts)
            {
                m_oDA.RunExecute("SaveLandedCost", "@PurchaseOrderID", PurchaseOrderID, "@LandedCostTemplateID", cost.LandedCostTemplateID,
                    "@Name", cost.Name, "@Description", cost.Description, "@Cost", cost.Cost, "@CostType", (int)cost.CostType,
                    "@RateType", (int)cost.RateType, "@DistributionMethod", (int)cost.DistributionMethod, "@Order", cost.Order,
                    "@PPGFilterIDs", string.Join(",", cost.PPGFilterIDs));
            }
        }
    }
}
