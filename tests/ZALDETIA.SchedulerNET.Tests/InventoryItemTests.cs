/*
 * Tests InventoryItem's purchase suggestions, their adjustment for vendor limits, and the ordering
 * of an item group by category and then code.
 */
using Xunit;
using ZALDETIA.InventoryManager;

namespace ZALDETIA.SchedulerNET.Tests
{
    public class InventoryItemTests
    {
        [Fact]
        public void SuggestedPurchaseCoversTheReorderPointLessWhatIsFreeAndOrdered()
        {
            InventoryItem item = new InventoryItem { ReorderPoint = 50, OnHandQuantity = 40, CommittedQuantity = 10, WIPQuantity = 5, OrderedQuantity = 8 };

            // Free stock is 40 on hand less 10 committed and 5 in WIP, or 25; 50 less 25 free less
            // 8 ordered gives 17. At 100 on hand the shortfall is negative and the suggestion is
            // 0.
            Assert.Equal(17, item.GetSuggestedPurchaseQuantity(false, false));
            item.OnHandQuantity = 100;
            Assert.Equal(0, item.GetSuggestedPurchaseQuantity(false, false));
        }

        [Fact]
        public void VendorLimitsRaiseToTheMinimumAndRoundUpToTheMultipleBelowTheMaximum()
        {
            InventoryItem item = new InventoryItem { MinimumReorderQuantity = 10, MaximumOrderQuantity = 40, FixedReorderPoint = 12 };

            // With a multiple of 12, 23 rounds up to 24, and 5 is raised to the minimum 10 and
            // then rounded up to 12. Once the maximum is 30, rounding 25 up to 36 would pass it,
            // so the multiple below, 24, is used.
            Assert.Equal(24, item.AdjustSuggestedPurchaseQuantityForVendorRestrictions(23));
            Assert.Equal(12, item.AdjustSuggestedPurchaseQuantityForVendorRestrictions(5));
            item.MaximumOrderQuantity = 30;
            Assert.Equal(24, item.AdjustSuggestedPurchaseQuantityForVendorRestrictions(25));

            // A copied item keeps its minimum, so the copy's suggestions are raised the same way.
            InventoryItem copy = (InventoryItem)new InventoryItem { MinimumReorderQuantity = 10 }.CloneWithOutQuantities();
            Assert.Equal(10, copy.AdjustSuggestedPurchaseQuantityForVendorRestrictions(5));
        }

        [Fact]
        public void AGroupSortsByCategoryThenByCode()
        {
            InventoryItemGroupLimitedInfo group = new InventoryItemGroupLimitedInfo();
            group.Add(new InventoryItemLimitedInfo { Category = "B", Code = "2" });
            group.Add(new InventoryItemLimitedInfo { Category = "A", Code = "10" });
            group.Add(new InventoryItemLimitedInfo { Category = "B", Code = "1" });
            group.Add(new InventoryItemLimitedInfo { Category = "A", Code = "9" });
            group.AddSortColumn(new InventoryItemLimitedInfo.clsSortByCategory());
            group.AddSortColumn(new InventoryItemLimitedInfo.clsSortByCode());

            // A9 precedes A10, so codes are not compared as plain strings, where 10 would sort
            // first.
            Assert.Equal(new[] { "A9", "A10", "B1", "B2" }, group.SortMe().ConvertAll(i => i.Category + i.Code));
        }
    }
}
