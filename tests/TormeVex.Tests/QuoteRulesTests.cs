using System;
using System.Linq;
using TormeVex.NameValue;
using TormeVex.Quotation;
using Xunit;

namespace TormeVex.Tests
{
    /// <summary>The model's rules the quote's copy and save and the server's look-ups rest on.</summary>
    public class QuoteRulesTests
    {
        [Fact]
        public void QuoteCopy_KeepsEachLineItemsQuantityAndCancelState_SoItsTotalsStay()
        {
            clsQuotation quote = new clsQuotation();
            clsLineItemMaster master = new clsLineItemMaster();
            master.LineItems.Add(new clsLineItem { Quantity = 3, ListPrice = 50, DealerExtendedPrice = 90 });
            master.LineItems.Add(new clsLineItem { Quantity = 1, ListPrice = 70, DealerExtendedPrice = 40, Canceled = CanceledStatus.Canceled });
            quote.AddLineItemMaster(master);

            // As ElnoDex's invoice package and ZALDETIA.UpdatePK's edit copy the quote; a line crosses the configurator's domain the same way.
            QuotePricingTotals totals = Pricing.GetQuoteTotals(quote.SmartClone(true, true), new QuotePricingParams());

            Assert.Equal(150, totals.TotalListPrice, 6);
            Assert.Equal(90, totals.DealerGrandTotal, 6);
        }

        [Fact]
        public void SavePricing_TheDiscountIsTheDealerTotalsJustPriced()
        {
            // SimpleQuoteOperations.UpdatePricesBeforeSave sets the dealer totals, then works out the discount, then the customer totals.
            clsQuotation quote = new clsQuotation { TotalDealerPriceWithoutDiscount = 1000, TotalDealerPrice = 900, TotalCustomerPriceWithoutDiscount = 500, TotalCustomerPrice = 500 };

            quote.CalculateDiscountAmount();
            quote.CalculateDiscountPercent();

            Assert.Equal(100, quote.DiscountAmount, 6);
            Assert.Equal(10, quote.DiscountPercent, 6);
        }

        [Fact]
        public void HarnessTotals_DealerAndSetupChargeTaxesOnlyWhereTheyAreTaxed()
        {
            // WeltaRia.PKTestHarness's quote totals add each line's dealer taxes and the setup charges' taxes: the
            // dealer's at the Tax3 and Tax4 percents, as ZALDETIA.SchedulerNET's invoice takes them; the customer's at Tax1 and Tax2.
            clsLineItem taxed = new clsLineItem { DealerIsTaxable = true, Tax1 = 0.08, Tax2 = 0.03, Tax3 = 5, Tax4 = 2, DealerExtendedPrice = 200 };
            clsLineItem untaxed = new clsLineItem { Tax1 = 0.08, Tax2 = 0.03, Tax3 = 5, Tax4 = 2, DealerExtendedPrice = 200 };
            SetupChargeList charges = new SetupChargeList
            {
                new SetupCharge { DealerTaxable = TaxCalculationTypes.Tax1, Tax1 = 0.05, Tax2 = 0.02, Tax3 = 6, Tax4 = 4, DealerPrice = 100, CustomerPrice = 150, FreightPct = 0.1f, FreightCharge = 5, FreightTaxable = true },
                new SetupCharge { DealerTaxable = TaxCalculationTypes.Both, Tax1 = 0.05, Tax2 = 0.02, Tax3 = 6, Tax4 = 4, DealerPrice = 50, CustomerPrice = 80, FreightCharge = 8 }
            };

            Assert.Equal((10, 4, 0), (Pricing.CalculateDealerTax1(taxed, 0, 0, 0, 0), Pricing.CalculateDealerTax2(taxed, 0, 0, 0, 0), Pricing.CalculateDealerTax1(untaxed, 0, 0, 0, 0)));
            Assert.Equal(9, charges.GetDealerTax1(), 6);
            Assert.Equal(2, charges.GetDealerTax2(), 6);
            Assert.Equal(0.07 * 230, charges.GetCustomerSalesTax(), 6);
            Assert.Equal(0.07 * 20, charges.GetTaxableCustomerFreightCharge(), 6);
        }

        [Fact]
        public void Renumbering_ALineInsertedAtALockedNumberKeepsIt()
        {
            // As ZALDETIA.UpdatePK's incremental insert: a new line between 3 and the locked 6 takes 4, locked, then the quote is renumbered.
            clsQuotation quote = new clsQuotation();
            foreach (int number in new[] { 1, 2, 3, 6 })
                quote.LineItemMasters.Add(new clsLineItemMaster(number) { NumberLocked = number == 6 });

            quote.InsertLineItemMaster(new clsLineItemMaster(4) { NumberLocked = true }, 3);
            quote.ResetLineItemMasterNumber();

            Assert.Equal(new[] { 1, 2, 3, 4, 6 }, quote.LineItemMasters.Cast<clsLineItemMaster>().Select(line => line.Number));
        }

        [Fact]
        public void LineSerialization_KeepsTheLinesPKVersionAndBrand()
        {
            // ZALDETIA.CallOldParadigm's transformation release check on an edit reads both from a line read back from the local store.
            clsLineItemMaster line = new clsLineItemMaster(1) { ProductKnowledgeVer = 101, BrandID = 3 };
            clsLineItemMaster read = new clsLineItemMaster();
            read.LoadSerialization(line.GetSerialization());

            Assert.Equal((101, 3), (read.ProductKnowledgeVer, read.BrandID));
        }

        [Fact]
        public void AlternateCopy_RemovesTheSpecialOrderApprovalAndBOMAsAskedAndKeepsThePrices()
        {
            // As ParadigmPlus's alternate calls it: (remove the approval, the PK sets special order prices, changed attributes, remove the BOM).
            clsQuotation quote = new clsQuotation();
            quote.LineItemMasters.Add(new clsLineItemMaster(1) { IsLocked = true });
            clsLineItem line = new clsLineItem { IsLocked = true, SpecialOrderApproval = true, SpecialOrderBOM = "<bom />", CustomerPrice = 50 };
            quote.LineItemMasters[0].LineItems.Add(line);

            quote.ResetLIMFieldsForCopy(true, false, false, true);

            Assert.Equal((false, false, false, (string)null, 50.0), (quote.LineItemMasters[0].IsLocked, line.IsLocked, line.SpecialOrderApproval, line.SpecialOrderBOM, line.CustomerPrice));
        }

        [Fact]
        public void ConfiguratorPKInformation_EachOf173sRequestFlagsAsksForItsOwnData()
        {
            // ZALDETIA.RemoteDataAccessSQL's GetCurrentConfiguratorPKInformation tests each wish with a bitwise and.
            CurrentConfiguratorVersionData versions = CurrentConfiguratorVersionData.ConfiguratorVersion | CurrentConfiguratorVersionData.PKVersion | CurrentConfiguratorVersionData.BrandFilteredPKVersion;

            Assert.NotEqual(0, (int)(CurrentConfiguratorVersionData.ConfiguratorVersion & CurrentConfiguratorVersionData.ConfiguratorVersion));
            Assert.Equal(0, (int)(CurrentConfiguratorVersionData.ConfiguratorVersion & CurrentConfiguratorVersionData.PKVersion));
            Assert.Equal(0, (int)(CurrentConfiguratorVersionData.WorkingPath & versions));
        }

        [Fact]
        public void BrandConnection_SwapsOnlyTheDatabaseFieldForTheBrandsDatabase()
        {
            // As BrandList.SetSqlConnectionFromParadigmConnection points each brand at its own database (RunUnitTestTemplate, PKTestAutomation).
            var brand = new TormeVex.Brands.Brand { DatabaseName = "PKDoors" };

            brand.SetSqlConnectionFromParadigmConnection("Server=PK;Database=PK;User ID=PK");

            Assert.Equal("Server=PK;Database=PKDoors;User ID=PK", brand.SqlConnectionString);
        }
    }
}
