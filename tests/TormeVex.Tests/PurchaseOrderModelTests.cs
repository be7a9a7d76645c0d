/*
 * Tests how PurchaseOrder spreads discounts and landed costs over its part lines, and how
 * PurchaseLotList keeps a filtered lot list current as lots are added.
 */
using System;
using TormeVex.Purchasing;
using TormeVex.Scheduling;
using Xunit;

namespace TormeVex.Tests
{
    /// <summary>The revised purchase order's cost rules: discounts and landed costs spread over its lines, and its lots.</summary>
    public class PurchaseOrderModelTests
    {
        private static PurchasedPartsGroup Line(string code, double quantity, double cost)
        {
            // Lines start Open, and the landed-cost test cancels one.
            return new PurchasedPartsGroup { PartCode = code, Description = code, Quantity = quantity, BaseCost = cost, Status = PurchasedPartStatusEnum.Open };
        }

        [Fact]
        public void APercentDiscountIsTakenOffOnlyTheLinesItsFiltersLetThroughAndStoredNegative()
        {
            PurchaseOrder order = new PurchaseOrder();
            PurchasedPartsGroup hinge = Line("HINGE", 10, 2.0), glass = Line("GLASS", 5, 6.0);
            order.PurchasedPartsGroups.AddRange(new[] { hinge, glass });
            VendorDiscount volume = new VendorDiscount { DiscountType = VendorDiscountType.Auto, Amount = 10 };
            // The discount control excludes the line through a filter holding a copy of it.
            volume.Filters.Add(new VendorDiscountFilter { FilterType = VendorDiscountFilterType.PPG, PurchasedPartsGroupFilter = (PurchasedPartsGroup)glass.Clone(), PurchasedPartsGroupFilterInclusive = false });
            order.Discounts.Add(volume);

            // Hinge is 10 x 2.0 = 20, and 10 percent of it gives the -2.00; the exclusive filter
            // leaves glass out.
            order.CalculateDiscounts();

            Assert.Equal(-2.00m, volume.CalculatedAmount);
            Assert.Equal((-2.00m, 0m), (hinge.Discount, glass.Discount));
            // Glass gets no entry even though the filter held only a clone of it, not the line
            // itself.
            Assert.False(volume.DistributedDiscounts.ContainsKey(glass));
            Assert.Equal(-2.00m, order.TotalDiscount);
        }

        [Fact]
        public void AFixedLandedCostIsSpreadByQuantityOverTheOpenLinesInItsRangeAndAnAutoRateReadsTheirWeight()
        {
            PurchaseOrder order = new PurchaseOrder();
            PurchasedPartsGroup hinge = Line("HINGE", 10, 2.0), glass = Line("GLASS", 5, 6.0), frame = Line("FRAME", 20, 1.0), cheap = Line("SCREW", 40, 0.1);
            // Frame has a base cost of 1, inside the range, but being cancelled it takes no
            // freight.
            frame.Status = PurchasedPartStatusEnum.Cancelled;
            hinge.Weight = 0.5;
            glass.Weight = 4;
            order.PurchasedPartsGroups.AddRange(new[] { hinge, glass, frame, cheap });
            LandedCost freight = new LandedCost { CostType = LandedCostCostType.Fixed, Cost = 30, DistributionMethod = LandedCostDistributionMethod.Quantity };
            // RangeMin 1 on BaseCost keeps out the screws at 0.1, and hinge and glass remain among
            // the open lines.
            freight.Filters.Add(new LandedCostFilter { FilterType = LandedCostFilterType.Range, RangeFilterMethod = LandedCostRangeFilterMethod.BaseCost, RangeMin = 1 });
            LandedCost duty = new LandedCost { CostType = LandedCostCostType.Auto, RateType = LandedCostRateType.Weight, Cost = 0.1m, DistributionMethod = LandedCostDistributionMethod.NotDistributed };
            order.LandedCosts.Add(freight);
            order.LandedCosts.Add(duty);

            order.CalculateLandedCosts();

            // Freight of 30 over 10 + 5 = 15 units gives 2 per unit: hinge 20, glass 10.
            Assert.Equal((20m, 10m, 0m, 0m), (hinge.LandedCost, glass.LandedCost, frame.LandedCost, cheap.LandedCost));
            Assert.Equal(30m, freight.CalculatedCost);
            // 0.1 per weight unit over the hinges (10 x 0.5) and glass (5 x 4); the screws weigh nothing.
            Assert.Equal(2.5m, duty.CalculatedCost);
            // The order gets its duty worked out but spread over no line, so no line's LandedCost
            // includes it.
            Assert.Empty(duty.DistributedCosts);
        }

        [Fact]
        public void ALotCreatedWhileALinesLotsAreKeptJoinsThatLinesListAndAnotherBranchsLotsStayOut()
        {
            PurchaseLotList lots = new PurchaseLotList { MaintainCurrentFilteredList = true };
            lots.Create(7, 100, 0, DateTime.Today, 3, 1, Guid.Empty, "ann").ReceivedQuantity = 4;
            lots.Create(7, 100, 0, DateTime.Today, 3, 2, Guid.Empty, "ann").ReceivedQuantity = 9;

            PurchaseLotList line = lots.FilteredList(100, 3, 1);
            // Created after line was taken, yet it joins that list because
            // MaintainCurrentFilteredList is set and its arguments match.
            lots.Create(7, 100, 0, DateTime.Today, 3, 1, Guid.Empty, "ann").ReceivedQuantity = 2;

            Assert.Same(line, lots.CurrentFilteredList);
            // 4 from the first lot plus 2 from the new one; the 9 belongs to the other branch.
            Assert.Equal(6, line.TotalReceivedQuantity);
            // A 0 in the last position matches both branches, so all three lots come back.
            Assert.Equal(3, lots.FilteredList(100, 3, 0).Count);
        }
    }
}
