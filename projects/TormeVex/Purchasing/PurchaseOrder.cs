using System;
using System.Collections.Generic;
using System.Linq;
using TormeVex.Scheduling;

namespace TormeVex.Purchasing
{
    /// <summary>
    /// Written from its callers (ZALDETIA.SchedulerNET's purchase order editor, discount and landed cost controls, PO report,
    /// PurchasingClassLibrary; ZALDETIA.SchedulerNET's FormEditPurchaseOrder; ZALDETIA.SchedulerNET's AfterLoadPurchaseOrderFromDatabaseParams); in no
    /// part. A purchase order: its vendor, ship-to branch, status, dates and terms, its lines (PurchasedPartsGroups),
    /// the lots received against them, and the landed costs and discounts spread over them.
    /// </summary>
    public class PurchaseOrder
    {
        public int PurchaseOrderID { get; set; }
        public int PurchaseOrderNumber { get; set; }
        public PurchaseOrderType PurchaseOrderType { get; set; }
        public PurchasedPartStatusEnum Status { get; set; } = PurchasedPartStatusEnum.Open;
        public PurchasedPartStatusEnum PreviousStatus { get; set; } = PurchasedPartStatusEnum.Open;
        public int VendorID { get; set; }
        public int ShippingAddressID { get; set; }
        public string ShippingMethod { get; set; } = string.Empty;
        public int FreeOnBoardID { get; set; }
        public string FreeOnBoardName { get; set; } = string.Empty;
        public double ShippingCost { get; set; }
        public int CurrencyID { get; set; }
        public string CurrencyName { get; set; } = string.Empty;
        public DateTime PurchaseDate { get; set; }
        public DateTime ExpectedDate { get; set; }
        public DateTime HoldDate { get; set; }
        public string VendorInvoiceNumber { get; set; } = string.Empty;
        public string Comment { get; set; } = string.Empty;
        public bool Confirmed { get; set; }
        public bool? IsSent { get; set; }
        public bool IsOutstanding { get; set; }
        public bool IsModified { get; set; }
        public POFaxEmailMethods POMethod { get; set; }
        public DealerQuoteInfo QuoteInfo { get; set; }
        public int VendorShipmentID { get; set; }
        public string VendorShipmentName { get; set; } = string.Empty;

        public Guid? CreatedByUserID { get; set; }
        public bool AwaitingApproval { get; set; }
        public Guid? ApprovalUserID { get; set; }
        public string ApprovalUsername { get; set; }
        public DateTime? ApprovalDate { get; set; }
        public bool? AwaitingAcceptance { get; set; }
        public Guid? AcceptedReceptionsUserID { get; set; }
        public string AcceptedReceptionsUserName { get; set; }

        public List<PurchasedPartsGroup> PurchasedPartsGroups { get; set; } = new List<PurchasedPartsGroup>();
        public PurchaseLotList PurchaseLots { get; set; } = new PurchaseLotList();
        public LandedCostList LandedCosts { get; set; } = new LandedCostList();
        public VendorDiscountList Discounts { get; set; } = new VendorDiscountList();
        public List<PurchaseOrderHistory> History { get; set; } = new List<PurchaseOrderHistory>();

        /// <summary>An order not yet saved has no ID.</summary>
        public bool IsNew { get { return PurchaseOrderID == 0; } }
        public bool HasVendor { get { return VendorID != 0; } }
        public bool HasShipToLocation { get { return ShippingAddressID != 0; } }

        /// <summary>The discounts' calculated amounts, stored negative as the lines' Discount.</summary>
        public decimal TotalDiscount { get { return Discounts.Sum(d => d.CalculatedAmount); } }

        /// <summary>The lines costs and discounts are spread over: not deleted, not cancelled.</summary>
        private List<PurchasedPartsGroup> ActiveLines()
        {
            return PurchasedPartsGroups.Where(line => !line.ToBeDeleted && line.Status != PurchasedPartStatusEnum.Cancelled
                && line.Status != PurchasedPartStatusEnum.BackOrderedCancelledByVendor).ToList();
        }

        /// <summary>
        /// Works out each discount's amount and each line's share. A Cost or Manual discount is its Amount; an Auto or
        /// Markup discount is Amount percent of the cost of the lines it applies to (the amount's sign is not read). Amounts are stored negative and
        /// spread over those lines in proportion to their cost; each line's Discount is the sum of its shares.
        /// </summary>
        public void CalculateDiscounts()
        {
            List<PurchasedPartsGroup> lines = ActiveLines();
            foreach (PurchasedPartsGroup line in PurchasedPartsGroups)
                line.Discount = 0;
            foreach (VendorDiscount discount in Discounts)
            {
                discount.DistributedDiscounts.Clear();
                List<PurchasedPartsGroup> applies = lines.Where(line => line.DiscountApplies(discount, line.Type == PurchaseOrderType.Repair)).ToList();
                decimal cost = applies.Sum(line => line.ExtendedCost);
                decimal amount = discount.DiscountType == VendorDiscountType.Cost || discount.DiscountType == VendorDiscountType.Manual
                    ? Math.Abs(discount.Amount) : cost * Math.Abs(discount.Amount) / 100M;
                discount.CalculatedAmount = -Math.Round(amount, 2);
                foreach (PurchasedPartsGroup line in applies)
                {
                    decimal share = cost == 0 ? 0 : Math.Round(discount.CalculatedAmount * line.ExtendedCost / cost, 2);
                    discount.DistributedDiscounts[line] = share;
                    line.Discount += share;
                }
            }
        }

        /// <summary>
        /// Works out each landed cost and each line's share. A Fixed or Manual cost is its Cost; an Auto cost is Cost
        /// times the sum over the lines it applies to of their cost, quantity, volume or weight (RateType; None or a
        /// part instruction takes Cost as it is). It is spread over those lines by the distribution method's value
        /// (NotDistributed and NoneAcrossShipment spread nothing); each line's LandedCost is the sum of its shares.
        /// </summary>
        public void CalculateLandedCosts()
        {
            List<PurchasedPartsGroup> lines = ActiveLines();
            foreach (PurchasedPartsGroup line in PurchasedPartsGroups)
                line.LandedCost = 0;
            foreach (LandedCost cost in LandedCosts)
            {
                cost.DistributedCosts.Clear();
                List<PurchasedPartsGroup> applies = lines.Where(line => line.LandedCostApplies(cost, line.Type == PurchaseOrderType.Blanket)).ToList();
                decimal amount = cost.Cost;
                if (cost.CostType == LandedCostCostType.Auto && cost.RateType <= LandedCostRateType.Weight)
                    amount = cost.Cost * applies.Sum(line => LineValue(line, (int)cost.RateType));
                cost.CalculatedCost = Math.Round(amount, 2);
                if (cost.DistributionMethod > LandedCostDistributionMethod.Weight)
                    continue;
                decimal total = applies.Sum(line => LineValue(line, (int)cost.DistributionMethod));
                foreach (PurchasedPartsGroup line in applies)
                {
                    decimal share = total == 0 ? 0 : Math.Round(cost.CalculatedCost * LineValue(line, (int)cost.DistributionMethod) / total, 2);
                    cost.DistributedCosts[line] = share;
                    line.LandedCost += share;
                }
            }
        }

        /// <summary>A line's total base and landed cost (0), base cost (1), quantity (2), volume (3) or weight (4), as the rate and distribution enums number them.</summary>
        private static decimal LineValue(PurchasedPartsGroup Line, int Basis)
        {
            decimal quantity = (decimal)Line.Quantity;
            switch (Basis)
            {
                case 0: return Line.ExtendedCost + Line.LandedCost;
                case 1: return Line.ExtendedCost;
                case 2: return quantity;
                case 3: return (decimal)Line.Volume * quantity;
                default: return (decimal)Line.Weight * quantity;
            }
        }
    }
}
