using System;
using System.Collections.Generic;
using System.Linq;

using TormeVex.Purchasing;
using TormeVex.Scheduling;

namespace ZALDETIA.SchedulerNET
{
    /// <summary>
    /// A purchase order as the purchase order editor, its part dialog and the purchasing library
    /// read and change it: its header, its lines grouped by part, and its landed costs and
    /// discounts, which it works out over its lines.
    /// </summary>
    public class PurchaseOrder
    {
        public int PurchaseOrderID { get; set; }
        public int PurchaseOrderNumber { get; set; }
        public PurchaseOrderType PurchaseOrderType { get; set; }
        public PurchasedPartStatusEnum Status { get; set; }
        public PurchasedPartStatusEnum PreviousStatus { get; set; }
        public bool IsNew { get; set; }
        public bool IsModified { get; set; }
        public int VendorID { get; set; }
        public int ShippingAddressID { get; set; }
        public string ShippingMethod { get; set; } = string.Empty;
        public int FreeOnBoardID { get; set; }
        public string FreeOnBoardName { get; set; } = string.Empty;
        public DateTime PurchaseDate { get; set; }
        public DateTime ExpectedDate { get; set; }
        public DateTime HoldDate { get; set; }
        /// <summary>double.MinValue when the order has no shipping cost.</summary>
        public double ShippingCost { get; set; } = double.MinValue;
        public string Comment { get; set; } = string.Empty;
        public string VendorInvoiceNumber { get; set; } = string.Empty;
        public int VendorShipmentID { get; set; }
        public string VendorShipmentName { get; set; } = string.Empty;
        public int CurrencyID { get; set; }
        public string CurrencyName { get; set; } = string.Empty;
        public bool? IsSent { get; set; }
        public bool Confirmed { get; set; }
        public bool IsOutstanding { get; set; }
        public POFaxEmailMethods POMethod { get; set; }
        public Guid? CreatedByUserID { get; set; }
        public Guid? ApprovalUserID { get; set; }
        public string ApprovalUsername { get; set; }
        public DateTime? ApprovalDate { get; set; }
        public bool AwaitingApproval { get; set; }
        public bool? AwaitingAcceptance { get; set; }
        public Guid? AcceptedReceptionsUserID { get; set; }
        public string AcceptedReceptionsUserName { get; set; }
        public DealerQuoteInfo QuoteInfo { get; set; }
        public List<PurchasedPartsGroup> PurchasedPartsGroups { get; set; } = new List<PurchasedPartsGroup>();
        public PurchaseLotList PurchaseLots { get; set; } = new PurchaseLotList();
        public LandedCostList LandedCosts { get; set; } = new LandedCostList();
        public VendorDiscountList Discounts { get; set; } = new VendorDiscountList();
        public List<PurchaseOrderHistory> History { get; set; } = new List<PurchaseOrderHistory>();

        public bool HasVendor
        {
            get { return VendorID != 0; }
        }

        public bool HasShipToLocation
        {
            get { return ShippingAddressID != 0; }
        }

        /// <summary>Sum of the discounts worked out over the lines; discounts are held negative.</summary>
        public decimal TotalDiscount
        {
            get { return Discounts.Sum(d => d.CalculatedAmount); }
        }

        /// <summary>The lines that take part in costs and discounts: not deleted and not cancelled.</summary>
        private List<PurchasedPartsGroup> ActiveLines()
        {
            return PurchasedPartsGroups.Where(p => !p.ToBeDeleted && p.Status != PurchasedPartStatusEnum.Cancel
                && p.Status != PurchasedPartStatusEnum.Cancelled).ToList();
        }

        /// <summary>
        /// Works out every landed cost in priority order (lower Order first, a blank Order of -1
        /// last, then by template) over the lines its filters let through, distributes it over
        /// them, and totals each line's landed cost. Each distributed share raises that line's
        /// base-and-landed cost for the landed costs after it.
        /// </summary>
        public void CalculateLandedCosts()
        {
            List<PurchasedPartsGroup> lines = ActiveLines();
            Dictionary<PurchasedPartsGroup, decimal> running = new Dictionary<PurchasedPartsGroup, decimal>();
            foreach (PurchasedPartsGroup ppg in PurchasedPartsGroups)
            {
                ppg.LandedCost = 0;
            }
            foreach (PurchasedPartsGroup ppg in lines)
            {
                running[ppg] = ppg.BaseExtendedCost;
            }

            List<LandedCost> ordered = LandedCosts.ToList();
            ordered.Sort(delegate(LandedCost oLC1, LandedCost oLC2)
            {
                if (oLC1.Order == oLC2.Order)
                {
                    return oLC1.LandedCostTemplateID.CompareTo(oLC2.LandedCostTemplateID);
                }
                if (oLC1.Order == -1)
                {
                    return 1;
                }
                if (oLC2.Order == -1)
                {
                    return -1;
                }
                return oLC1.Order.CompareTo(oLC2.Order);
            });

            foreach (LandedCost lc in ordered)
            {
                lc.DistributedCosts.Clear();
                lc.PartInstructionError = null;
                bool isStock = PurchaseOrderType == PurchaseOrderType.Stock;
                List<PurchasedPartsGroup> applies = lines.Where(p => p.LandedCostApplies(lc, isStock, running[p])).ToList();
                Dictionary<PurchasedPartsGroup, decimal> rateStat = new Dictionary<PurchasedPartsGroup, decimal>();
                foreach (PurchasedPartsGroup ppg in applies)
                {
                    rateStat[ppg] = LandedCostStatistic(lc, ppg, running[ppg], lc.RateType == LandedCostRateType.PartInstruction, (int)lc.RateType);
                }

                decimal total = 0;
                if (applies.Count > 0)
                {
                    total = (lc.CostType == LandedCostCostType.Auto && lc.RateType != LandedCostRateType.None && lc.RateType != LandedCostRateType.NoValue)
                        ? rateStat.Values.Sum() * lc.Cost
                        : lc.Cost;
                }
                lc.CalculatedCost = total;

                if (lc.DistributionMethod == LandedCostDistributionMethod.NotDistributed || lc.DistributionMethod == LandedCostDistributionMethod.NoneAcrossShipment)
                {
                    continue;
                }
                Dictionary<PurchasedPartsGroup, decimal> share = new Dictionary<PurchasedPartsGroup, decimal>();
                foreach (PurchasedPartsGroup ppg in applies)
                {
                    share[ppg] = LandedCostStatistic(lc, ppg, running[ppg], lc.DistributionMethod == LandedCostDistributionMethod.PartInstruction, (int)lc.DistributionMethod);
                }
                decimal shareTotal = share.Values.Sum();
                foreach (PurchasedPartsGroup ppg in applies)
                {
                    decimal amount = (shareTotal != 0 && share[ppg] != 0) ? share[ppg] / shareTotal * total : 0;
                    running[ppg] += amount;
                    ppg.LandedCost += amount;
                    lc.DistributedCosts.Add(ppg, amount);
                }
            }
            UpdateNetCosts();
        }

        /// <summary>
        /// A line's figure for a landed cost's rate or distribution: its base and landed cost, its
        /// base cost, or its quantity, volume or weight in stock units; for a part instruction, the
        /// number the line's instruction holds (a line without it gives 0 and marks the cost).
        /// </summary>
        private static decimal LandedCostStatistic(LandedCost lc, PurchasedPartsGroup ppg, decimal baseAndLanded, bool byInstruction, int method)
        {
            if (byInstruction)
            {
                string key = method == (int)lc.RateType && lc.RateType == LandedCostRateType.PartInstruction ? lc.PartInstructionForRateType : lc.PartInstructionForDistribution;
                decimal value;
                if (key != null && ppg.PartInstructions.ContainsKey(key) && decimal.TryParse(ppg.PartInstructions[key], out value))
                {
                    return value * Convert.ToDecimal(ppg.Quantity);
                }
                lc.PartInstructionError = "The part instruction '" + key + "' was not found for part " + ppg.PartCode + ".";
                return 0;
            }
            switch ((LandedCostDistributionMethod)method)
            {
                case LandedCostDistributionMethod.BaseAndLandedCost:
                    return baseAndLanded;
                case LandedCostDistributionMethod.BaseCost:
                    return ppg.BaseExtendedCost;
                case LandedCostDistributionMethod.Quantity:
                    return Convert.ToDecimal(ppg.Quantity * ppg.ConversionFactor);
                case LandedCostDistributionMethod.Volume:
                    return Convert.ToDecimal(ppg.Volume * ppg.Quantity * ppg.ConversionFactor);
                case LandedCostDistributionMethod.Weight:
                    return Convert.ToDecimal(ppg.Weight * ppg.Quantity * ppg.ConversionFactor);
            }
            return 0;
        }

        /// <summary>
        /// Works out every discount over the lines it applies to. A cost discount takes its amount
        /// as a rate of each line's base cost (or of the number in the line's part instruction for
        /// a part instruction rate); an automatic discount is a rate of the lines' base cost; a
        /// manual or markup discount is its amount spread over the lines by base cost. Discounts
        /// are held negative, so adding them lowers the order's total.
        /// </summary>
        public void CalculateDiscounts()
        {
            List<PurchasedPartsGroup> lines = ActiveLines();
            foreach (PurchasedPartsGroup ppg in PurchasedPartsGroups)
            {
                ppg.Discount = 0;
            }
            foreach (VendorDiscount vd in Discounts)
            {
                vd.DistributedDiscounts.Clear();
                vd.PartInstructionError = null;
                List<PurchasedPartsGroup> applies = lines.Where(p => p.DiscountApplies(vd, p.Type == PurchaseOrderType.Repair)).ToList();
                decimal baseTotal = applies.Sum(p => p.BaseExtendedCost);
                foreach (PurchasedPartsGroup ppg in applies)
                {
                    decimal amount;
                    if (vd.DiscountType == VendorDiscountType.Cost || vd.DiscountType == VendorDiscountType.Auto)
                    {
                        decimal rate = vd.Amount;
                        if (vd.RateType == VendorDiscountRateType.PartInstruction)
                        {
                            string value;
                            if (!ppg.PartInstructions.TryGetValue(vd.PartInstructionForRateType ?? string.Empty, out value) || !decimal.TryParse(value, out rate))
                            {
                                vd.PartInstructionError = "The part instruction '" + vd.PartInstructionForRateType + "' was not found for part " + ppg.PartCode + ".";
                                rate = 0;
                            }
                        }
                        amount = ppg.BaseExtendedCost * rate;
                    }
                    else
                    {
                        amount = baseTotal != 0 ? vd.Amount * ppg.BaseExtendedCost / baseTotal : 0;
                    }
                    amount = -Math.Abs(amount);
                    ppg.Discount += amount;
                    vd.DistributedDiscounts.Add(ppg, amount);
                }
                vd.CalculatedAmount = vd.DistributedDiscounts.Values.Sum();
            }
            UpdateNetCosts();
        }

        /// <summary>Each line's net cost: its unit cost with its share of landed costs and discounts.</summary>
        private void UpdateNetCosts()
        {
            foreach (PurchasedPartsGroup ppg in PurchasedPartsGroups)
            {
                ppg.NetCost = ppg.Quantity != 0
                    ? ppg.BaseCost + Convert.ToDouble(ppg.LandedCost + ppg.Discount) / ppg.Quantity
                    : ppg.BaseCost;
            }
        }
    }

    /// <summary>One entry of a purchase order's history.</summary>
    public class PurchaseOrderHistory
    {
        public string Action { get; set; } = string.Empty;
        public PurchasedPartStatusEnum Status { get; set; }
        public string Message { get; set; } = string.Empty;
        public string UserName { get; set; }
        public DateTime EntryDate { get; set; }
    }
}
