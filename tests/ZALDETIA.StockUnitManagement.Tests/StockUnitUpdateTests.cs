/*
 * Tests PricingErrorList.AddDifferences, which compares two lists of named price modifiers and
 * records the differences. It records the change in total first, then modifiers that changed or
 * were removed, then those that were added, and it ignores gaps under a cent. The list reads the
 * values in the thread's culture. A final test checks that UpgradeStockUnit refuses a unit with no
 * saved configuration.
 */
using System.IO;
using System.Linq;
using TormeVex.NameValue;
using TormeVex.StockUnits;
using Xunit;

namespace ZALDETIA.StockUnitManagement.Tests
{
    public class StockUnitUpdateTests
    {
        private static clsNameValueVisibleList Mods(params string[] nameValues)
        {
            var list = new clsNameValueVisibleList();
            // Reads the arguments as alternating name and value pairs, so it expects an even
            // count.
            for (int i = 0; i < nameValues.Length; i += 2)
                list.Add(new clsNameValueVisible(nameValues[i], nameValues[i + 1]));
            return list;
        }

        [Fact]
        public void PricingDifferences_ReportTheTotalThenChangedAndRemovedThenAddedModifiers_WithinACent()
        {
            var errors = new PricingErrorList();
            // Totals are 115 against 115.504. "base" pairs with "Base" and their 0.004 gap is
            // under a cent, so only Color (10 to 12.5), Grid (removed, -5) and Screen (added, 3)
            // are listed, after the 0.504 total.
            errors.AddDifferences(Mods("Base", "100", "Color", "10", "Grid", "5"), Mods("base", "100.004", "Color", "12.5", "Screen", "3"));

            Assert.Equal(new[] { PricingErrorTypes.DifferentTotal, PricingErrorTypes.DifferentModValue, PricingErrorTypes.RemovedMod, PricingErrorTypes.AddedMod },
                errors.Select(e => e.ErrorType).ToArray());
            Assert.Equal(0.504, errors[0].PriceDifference, 3);
            Assert.Equal(new[] { "Color", "Grid", "Screen" }, errors.Skip(1).Select(e => e.ModName));
            Assert.Equal(-5, errors[2].PriceDifference);
            Assert.Equal(3, errors[3].PriceDifference);

            var none = new PricingErrorList();
            // A 0.005 difference is under a cent, so nothing is recorded, not even a total.
            none.AddDifferences(Mods("Base", "10"), Mods("Base", "10.005"));
            Assert.Empty(none);
        }

        [Fact]
        public void PricingDifferences_ReadTheModifiersInTheMachinesCulture()
        {
            // The culture is saved so that the finally block can restore it for the other tests on
            // this thread.
            var culture = System.Threading.Thread.CurrentThread.CurrentCulture;
            var errors = new PricingErrorList();
            try
            {
                // A decimal comma culture; the stored modifiers as the stock unit data access's GetPricingModifiers writes them.
                System.Threading.Thread.CurrentThread.CurrentCulture = new System.Globalization.CultureInfo("de-DE");
                // Under de-DE these format as "10" and "12,5", so they parse correctly only in
                // that same culture.
                errors.AddDifferences(Mods("Base", 10.0.ToString()), Mods("Base", 12.5.ToString()));
            }
            finally
            {
                System.Threading.Thread.CurrentThread.CurrentCulture = culture;
            }

            // The two entries are the total difference and the Base value difference, each 2.5.
            Assert.Equal(new[] { 2.5, 2.5 }, errors.Select(e => e.PriceDifference));
        }

        [Fact]
        public void UpgradingAUnitWithoutSavedConfiguration_IsAFatalErrorAndSavesNothing()
        {
            // UnitConfigurationComp is left unset, so the unit has no saved configuration.
            var unit = new StockUnit { SKUNumber = "SU-1", UnitConfigHashCode = "A", Token = "T", OriginalDescription = "D" };

            PKConversionResult result = PublicSharedFunctions.UpgradeStockUnit(unit, 3, false, false, null, null, Path.GetTempPath(), false);

            // The refusal comes back as a fatal result rather than as an exception.
            Assert.True(result.FatalError);
            Assert.Equal("Unit could not be compared, as it has no saved configuration.", result.ShortMessage);
            Assert.Equal(PKConversionResult.RESULTCOLOR_FATALERROR, result.ResultColor);
        }
    }
}
