using System;
using System.Linq;
using TormeVex.NameValue;
using TormeVex.Quotation;
using Xunit;

namespace TormeVex.Tests
{
    /// <summary>The model's rules the quote's copy and save, the server's look-ups and the windows' status checks rest on.</summary>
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

            // As 043's invoice package and 293's edit copy the quote; a line crosses the configurator's domain the same way.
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
            // 272's quote totals add each line's dealer taxes and the setup charges' taxes: the
            // dealer's at the Tax3 and Tax4 percents, as 283's invoice takes them; the customer's at Tax1 and Tax2.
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
        public void ServerSave_ALineCanceledOnTheQuoteIsTheCanceledLineItsSaveLooksFor()
        {
            // 293 cancels a line item with Canceled; 173's save compares it with Line, and a stored line's state (0 when not canceled) with None.
            clsLineItem line = new clsLineItem { Canceled = CanceledStatus.Canceled };
            LineItemExistingData stored = new LineItemExistingData(line.LineItemID) { LineExists = true, Canceled = (CanceledStatus)0 };

            Assert.True(line.Canceled == CanceledStatus.Line && stored.Canceled == CanceledStatus.None);
            Assert.Equal("Canceled", line.Canceled.ToString());
            Assert.Equal("Active", stored.Canceled.ToString());
        }

        [Fact]
        public void ServerLists_AQuoteTheServerDeletedIsTheDeletedQuoteTheyLeaveOut()
        {
            // 173's delete stores eDeleted; its quote tree leaves out Deleted, its template name look-up DELETED.
            clsQuotation quote = new clsQuotation { Status = QuoteStatus.eDeleted };

            Assert.True(quote.Status == QuoteStatus.Deleted && quote.Status == QuoteStatus.DELETED);
            Assert.Equal(("eDeleted", 15, 22), (quote.Status.ToString(), (int)QuoteStatus.NotSet, (int)QuoteStatus.TEMPLATE));
        }

        [Fact]
        public void ServerQueries_InactiveClientsAreOneStoredStatus()
        {
            // 173's client search asks for InActive clients, its client list for Inactive ones.
            Assert.Equal(Convert.ToInt32(StatusTypes.Inactive), Convert.ToInt32(StatusTypes.InActive));
            Assert.Equal("Inactive", StatusTypes.InActive.ToString());
        }

        [Fact]
        public void ReportEmails_QueueOneNormalPriority()
        {
            // 173 queues a report e-mail at NORMAL, its older form and 036's caller at Normal.
            Assert.Equal(Convert.ToInt32(EmailPriority.Normal), Convert.ToInt32(EmailPriority.NORMAL));
        }

        [Fact]
        public void PurchaseOrders_OneCanceledByTheSchedulerIsTheCanceledOneItsWindowsTakeAsSuch()
        {
            // 285's purchasing library sets a purchase order Canceled; its part window and 283/284 test for Cancelled.
            Scheduling.PurchasedPartStatusEnum status = Scheduling.PurchasedPartStatusEnum.Canceled;

            Assert.True(status == Scheduling.PurchasedPartStatusEnum.Cancelled);
            Assert.Equal(("Canceled", 9), (status.ToString(), (int)Scheduling.PurchasedPartStatusEnum.Closed));
        }

        [Fact]
        public void PurchasedParts_APartiallyReceivedPartIsThePartialStatePurchaseLibMerges()
        {
            // 284's order window and 283's receiving scan set and read a part PartiallyReceived; 284's PurchaseLib merges it as ReceivePartial.
            Scheduling.PurchasedPartStatusEnum status = Scheduling.PurchasedPartStatusEnum.PartiallyReceived;

            Assert.True(status == Scheduling.PurchasedPartStatusEnum.ReceivePartial);
            Assert.Equal(("PartiallyReceived", 44), (status.ToString(), (int)Scheduling.PurchasedPartStatusEnum.Void));
        }

        [Fact]
        public void MeasurementTypes_016sDefaultBackendCrossesAsTheImperialOne236Compares()
        {
            // 016 hands the configurator its backend as a number (United_States_Inches by default); 140's data access falls back to it and 236 tests for Imperial.
            ManufacturerMeasurementTypes backend = (ManufacturerMeasurementTypes)Convert.ToInt32(ManufacturerMeasurementTypes.United_States_Inches);

            Assert.True(backend == ManufacturerMeasurementTypes.Imperial);
            Assert.Equal(new[] { 1, 1 }, new[] { (int)ManufacturerMeasurementTypes.ImperialVeronaType, (int)ManufacturerMeasurementTypes.InchModeStandard });
            Assert.Equal((5, 8), ((int)ManufacturerMeasurementTypes.English, (int)ManufacturerMeasurementTypes.Fraction));
        }

        [Fact]
        public void QuestionTypes_TheEditorsStoredTypesAreTheOnesTheConfiguratorCompares()
        {
            // 273's editor stores a question's type as 0-3 (MultiChoiceNumeric, FreeNumeric, FreeText, MultiChoiceText); 140 reads the number back, 019 and 261 compare these names.
            WeltaRia.QuestionTypes[] read = new[] { 0, 1, 2, 3 }.Select(stored => (WeltaRia.QuestionTypes)Convert.ToInt32(stored)).ToArray();

            Assert.Equal(new[] { WeltaRia.QuestionTypes.MultiChoiceNumeric, WeltaRia.QuestionTypes.FreeNumeric, WeltaRia.QuestionTypes.FreeText, WeltaRia.QuestionTypes.MultiChoiceText }, read);
            Assert.Equal((22, 131), ((int)WeltaRia.QuestionTypes.Answer, (int)WeltaRia.QuestionTypes.YN));
        }

        [Fact]
        public void ServiceOrders_016sLatestPKRepricingTakesTheServiceOrderType()
        {
            // 016 re-prices a service order's line on the latest PK when the quote's type is Service; 166 makes ServiceOrder.
            Assert.True(ChildQuoteTypes.ServiceOrder == ChildQuoteTypes.Service);
            Assert.Equal(("ServiceOrder", 11), (ChildQuoteTypes.ServiceOrder.ToString(), (int)ChildQuoteTypes.ServiceOrderWithOpenQuantities));
        }

        [Fact]
        public void Renumbering_ALineInsertedAtALockedNumberKeepsIt()
        {
            // As 293's incremental insert: a new line between 3 and the locked 6 takes 4, locked, then the quote is renumbered.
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
            // 016's transformation release check on an edit reads both from a line read back from the local store.
            clsLineItemMaster line = new clsLineItemMaster(1) { ProductKnowledgeVer = 101, BrandID = 3 };
            clsLineItemMaster read = new clsLineItemMaster();
            read.LoadSerialization(line.GetSerialization());

            Assert.Equal((101, 3), (read.ProductKnowledgeVer, read.BrandID));
        }

        [Fact]
        public void AlternateCopy_RemovesTheSpecialOrderApprovalAndBOMAsAskedAndKeepsThePrices()
        {
            // As 071's alternate calls it: (remove the approval, the PK sets special order prices, changed attributes, remove the BOM).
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
            // 173's GetCurrentConfiguratorPKInformation tests each wish with a bitwise and.
            CurrentConfiguratorVersionData versions = CurrentConfiguratorVersionData.ConfiguratorVersion | CurrentConfiguratorVersionData.PKVersion | CurrentConfiguratorVersionData.BrandFilteredPKVersion;

            Assert.NotEqual(0, (int)(CurrentConfiguratorVersionData.ConfiguratorVersion & CurrentConfiguratorVersionData.ConfiguratorVersion));
            Assert.Equal(0, (int)(CurrentConfiguratorVersionData.ConfiguratorVersion & CurrentConfiguratorVersionData.PKVersion));
            Assert.Equal(0, (int)(CurrentConfiguratorVersionData.WorkingPath & versions));
        }
    }
}
