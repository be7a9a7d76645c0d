using System;
using System.Collections.Generic;
using System.Linq;

namespace ZALDETIA.SchedulerNET
{
    /// <summary>
    /// A cost added to a purchase order on top of its lines' prices (freight, duty, handling): a
    /// fixed amount or a rate of the lines' cost, quantity, volume or weight, distributed over the
    /// lines its filters let through. DistributedCosts holds each line's share once distributed.
    /// </summary>
    public class LandedCost : ICloneable
    {
        public int LandedCostTemplateID { get; set; }
        public string PurchaseOrderID { get; set; } = string.Empty;
        public string Name { get; set; } = string.Empty;
        public string Description { get; set; } = string.Empty;
        public decimal Cost { get; set; }
        public LandedCostCostType CostType { get; set; }
        public LandedCostRateType RateType { get; set; }
        public LandedCostDistributionMethod DistributionMethod { get; set; }
        public int Order { get; set; }
        public bool CalculateAcrossShipment { get; set; }
        public decimal CalculatedCost { get; set; }
        public decimal TotalShipmentLandedCost { get; set; }
        public List<LandedCostFilter> Filters { get; set; } = new List<LandedCostFilter>();
        public Dictionary<PurchasedPart, decimal> DistributedCosts { get; set; } = new Dictionary<PurchasedPart, decimal>();

        /// <summary>The IDs of the purchase order lines the purchased-part-group filters point at.</summary>
        public List<string> PPGFilterIDs { get; private set; } = new List<string>();

        /// <summary>
        /// Points each purchased-part-group filter at the (combined) line of the order identical to
        /// it, so the saved filters name the order's current lines.
        /// </summary>
        public void UpdatePPGFilterIDs(List<PurchasedPart> CombinedParts, bool IsStock)
        {
            PPGFilterIDs = new List<string>();
            foreach (LandedCostFilter filter in Filters.Where(f => f.PPGFilter != null))
            {
                PurchasedPart match = CombinedParts.Find(p => PurchaseLib.CheckIfPPsAreIdentical(p, filter.PPGFilter, IsStock));
                if (match != null)
                    filter.PPGFilter = match;
                PPGFilterIDs.Add(filter.PPGFilter.ID);
            }
        }

        public object Clone()
        {
            LandedCost clone = (LandedCost)MemberwiseClone();
            clone.Filters = new List<LandedCostFilter>(Filters);
            clone.DistributedCosts = new Dictionary<PurchasedPart, decimal>(DistributedCosts);
            clone.PPGFilterIDs = new List<string>(PPGFilterIDs);
            return clone;
        }
    }
}
