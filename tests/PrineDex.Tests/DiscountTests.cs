/*
 * Tests for the discount types, all built in memory with nothing read from storage. They check
 * which value a client company discount reports and how it clones. They also cover how the
 * discount lists remove and add entries, how a discount names its price method, and how an import
 * row gathers errors and builds its key.
 */
using System;
using System.Collections.Specialized;
using System.Linq;
using TormeVex;
using Xunit;

namespace PrineDex.Tests
{
    public class DiscountTests
    {
        [Fact]
        public void CurrentValue_PrefersTheEffectiveDate_ThenThePreset_ThenThePercent()
        {
            var discount = new ClientCompanyDiscount { DiscountPercent = 5 };
            Assert.Equal(5f, discount.CurrentValue);

            // Selecting a preset copies its percent into DiscountPercent.
            discount.SelectedPresetDiscount = new PresetDiscount(Guid.NewGuid()) { DiscountPercent = 12 };
            Assert.Equal(12f, discount.DiscountPercent);

            // An effective date outranks both the preset and the percent.
            discount.CurrentClientDiscountEffectiveDate = new ClientDiscountEffectiveDate { Percent = 20 };
            Assert.Equal(20f, discount.CurrentValue);
        }

        [Fact]
        public void Clone_CopiesEffectiveDatesIntoNewObjects()
        {
            var discount = new ClientCompanyDiscount { ClientID = Guid.NewGuid(), IsDeleted = true };
            discount.EffectiveDates.Add(new ClientDiscountEffectiveDate { Percent = 7 });
            var clone = discount.Clone();
            Assert.Equal(discount.ClientID, clone.ClientID);
            Assert.True(clone.IsDeleted);
            Assert.Equal(7f, clone.EffectiveDates.Single().Percent);
            // The copy holds new effective-date objects, not the original references.
            Assert.NotSame(discount.EffectiveDates[0], clone.EffectiveDates[0]);
        }

        [Fact]
        public void Lists_RemoveEveryEntryWithTheID_AndAddARangeWithOneReset()
        {
            var id = Guid.NewGuid();
            var discounts = new DiscountList { new Discount { DiscountID = id }, new Discount(), new Discount { DiscountID = id } };
            // Both entries with the ID are removed, leaving only the one with a default ID.
            discounts.RemoveByID(id);
            Assert.Single(discounts);

            var list = new ClientCompanyDiscountList();
            var actions = new System.Collections.Generic.List<NotifyCollectionChangedAction>();
            list.CollectionChanged += (s, e) => actions.Add(e.Action);
            // Adding two items raises a single Reset event rather than one Add per item.
            list.AddRange(new ClientCompanyDiscountList { new ClientCompanyDiscount(), new ClientCompanyDiscount() });
            Assert.Equal(2, list.Count);
            Assert.Equal(new[] { NotifyCollectionChangedAction.Reset }, actions.ToArray());
        }

        [Fact]
        public void Discount_ShowsItsPriceMethod_ExceptNone()
        {
            Assert.Equal("Multiplier", new Discount { PriceMethod = PriceMethods.Multiplier }.PriceMethodString);
            // A discount left at the default price method shows an empty string.
            Assert.Equal(string.Empty, new Discount().PriceMethodString);
        }

        [Fact]
        public void ImportDiscount_CollectsRowErrors_UnderOneKey()
        {
            var row = new ImportDiscount { ClientNumber = "12", DiscountName = "3A", RowIndex = 4 };
            Assert.Equal(string.Empty, row.ErrorMessage);
            row.AddError("Bad date");
            row.AddError("Bad value");
            // The errors follow the row index, joined by semicolons and closed with a period.
            Assert.Equal("There are errors for Row 4: Bad date; Bad value.", row.ErrorMessage);
            // The key is the client number and the discount name joined with no separator: 12 and
            // 3A give 123A.
            Assert.Equal("123A", row.KeyString);
        }
    }
}
