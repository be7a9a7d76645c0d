/*
 * Checks the pricing and rights rules the dealer export depends on. These are
 * Pricing.GetQuoteTotals and the per-line-master totals, installation charge pricing, the
 * application version check and vendor-specific security rights. Each case builds its quote, lines
 * or versions by hand and compares the results with amounts worked out from them.
 */
using TormeVex;
using TormeVex.NameValue;
using TormeVex.Quotation;
using Xunit;
using ZALDETIA.User;
using ZALDETIA.Versioning;

namespace WeltaRia.BaseCampDealerIntegration.Tests
{
    /// <summary>The rules the export's totals, version check and two-step rights rest on.</summary>
    public class PricingAndVersionRulesTests
    {
        /// <summary>
        /// DealerPrice is fixed at 1 so that each line counts as priced.
        /// </summary>
        static clsLineItem Line(double dDealerExtended, double dCustomerExtended, double dList, double dQuantity)
        {
            return new clsLineItem { DealerExtendedPrice = dDealerExtended, CustomerExtendedPrice = dCustomerExtended, ListPrice = dList, Quantity = (float)dQuantity, DealerPrice = 1 };
        }

        [Fact]
        public void QuoteTotalsLeaveOutCanceledLinesAndAddTaxSurtaxUpToItsLimitAndFreight()
        {
            clsQuotation oQuote = new clsQuotation { TotalSalesTax = 7, TotalFreightCharges = 20 };
            clsLineItemMaster oMaster = new clsLineItemMaster();
            oMaster.LineItems.Add(Line(100, 150, 60, 2));
            clsLineItem oCanceled = Line(1000, 1000, 1000, 1);
            oCanceled.Canceled = CanceledStatus.Canceled;
            oMaster.LineItems.Add(oCanceled);
            oQuote.AddLineItemMaster(oMaster);
            ClientTaxCode oTaxCode = new ClientTaxCode { SurTaxRate = 10, SurTaxLimit = 50 };

            // Worked totals: the canceled line is left out, so the dealer total is 100 and the
            // list total is 60 × 2 = 120. The customer total is 150 plus tax 7, plus a surtax of
            // 10% on at most 50 (that is 5), plus freight 20.
            QuotePricingTotals oTotals = Pricing.GetQuoteTotals(oQuote, new QuotePricingParams { TaxCode = oTaxCode });

            Assert.Equal(100, oTotals.DealerGrandTotal);
            Assert.Equal(150 + 7 + 5 + 20, oTotals.CustomerGrandTotal, 6);
            Assert.Equal(120, oTotals.TotalListPrice);

            // With the surtax limit at 0, no surtax is added.
            oTaxCode.SurTaxLimit = 0;
            Assert.Equal(150 + 7 + 20, Pricing.GetQuoteTotals(oQuote, new QuotePricingParams { TaxCode = oTaxCode }).CustomerGrandTotal, 6);
        }

        [Fact]
        public void MasterTotalsLeaveOutUnpricedSpecialOrdersOnlyWhenTBDIsShown()
        {
            clsLineItemMaster oMaster = new clsLineItemMaster();
            oMaster.LineItems.Add(new clsLineItem { TwoStepPrice = 80, CustomerPrice = 120, OverrideDealerPrice = true, DealerPrice = 100 });
            oMaster.LineItems.Add(new clsLineItem { SpecialOrderUnit = true, CustomerPrice = 30 });

            // The first line's overridden dealer price of 100, customer price of 120 and two-step
            // price of 80 give the totals. With TBD shown, the special order line has no price
            // set, so it is left out and the exception flag is raised.
            QuotePricingTotals.CalculateTotalPricesForLIM(oMaster, out _, out _, out _, out _, out double dDealer, out _, out double dCustomer,
                out double dTwoStep, out bool bException, SpecialOrderBeforePricingSetDisplayTBD.Enabled);
            Assert.Equal(new[] { 100d, 120d, 80d }, new[] { dDealer, dCustomer, dTwoStep });
            Assert.True(bException);

            QuotePricingTotals.CalculateTotalPricesForLIM(oMaster, out _, out _, out _, out _, out _, out _, out dCustomer,
                out _, out _, SpecialOrderBeforePricingSetDisplayTBD.Disabled);
            // With TBD not shown, the special order line's 30 is added, so the customer total is
            // 120 + 30.
            Assert.Equal(150, dCustomer);
        }

        [Fact]
        public void InstallationChargesPriceTheChosenPartsWithTheLinesMarginAndQuantity()
        {
            clsLineItem oLine = new clsLineItem { Quantity = 3, MarkupPct = 0.2 };
            oLine.InstallationCharges.Add(new Charge { DealerLaborPrice = 30, DealerMaterialPrice = 10, DealerChargeQuantity = 2,
                DealerChargeType = InstallationChargeTypes.MaterialAndLabor, CustomerChargeType = InstallationChargeTypes.Labor });

            // The dealer charges material and labor: (30 + 10) × 2 × 3 = 240. The customer pays
            // labor only, 30 × 2 × 3 = 180, grossed up for a 0.2 margin: 180 / 0.8 = 225.
            oLine.InstallationCharges.ComputePricing(oLine, false, MarkupTypes.Margin, false, UserContexts.Dealer);

            Assert.Equal(240m, oLine.InstallationCharges.DealerTotal);
            Assert.Equal(225m, oLine.InstallationCharges.CustomerTotal);
        }

        [Fact]
        public void VersionCheckAsksForADownloadAClientInstallOrAReinstall()
        {
            bool bDownload = false, bInstall = false, bReInstall = false;
            FENMEROApplicationVersions oServer = new FENMEROApplicationVersions
            {
                new FENMEROApplicationVersion { Name = "FENMERO_App.ver", Version = "3.6.0.0" },
                new FENMEROApplicationVersion { Name = "FENMERO_CustomApp.ver", Version = "1.0.5.0" }
            };
            FENMEROApplicationVersions oCurrent = new FENMEROApplicationVersions
            {
                new FENMEROApplicationVersion { Name = "fenmero_app.ver", Version = "3.5.9.9" },
                new FENMEROApplicationVersion { Name = "FENMERO_CustomApp.ver", Version = "1.0.4.0" }
            };

            FENMEROApplicationVersions.CheckApplicationVersion(oServer, oCurrent, false, ref bDownload, ref bInstall, ref bReInstall);
            Assert.Equal(new[] { true, true, false }, new[] { bDownload, bInstall, bReInstall });

            // The flags are passed by reference and not reset, so bReInstall is still false from
            // the first call when this version drops to a lower major number.
            oCurrent[0].Version = "2.9.0.0";
            FENMEROApplicationVersions.CheckApplicationVersion(oServer, oCurrent, true, ref bDownload, ref bInstall, ref bReInstall);
            // With the third argument true the reinstall flag stays false; with it false, the same
            // versions set the flag.
            Assert.False(bReInstall);
            FENMEROApplicationVersions.CheckApplicationVersion(oServer, oCurrent, false, ref bDownload, ref bInstall, ref bReInstall);
            Assert.True(bReInstall);
        }

        [Fact]
        public void VendorRightOverridesTheGeneralOne()
        {
            clsUser oUser = new clsUser { SecurityXML = "<ZALDETIASecurity><TwoStep value=\"1\" /><TwoStep VendorID=\"7\" value=\"0\" /></ZALDETIASecurity>" };

            // The entry for vendor 7 denies the right despite the general grant, and vendor 8,
            // which has no entry of its own, falls back to the general value.
            Assert.False(oUser.ValidateSecurity("TwoStep", 7));
            Assert.True(oUser.ValidateSecurity("TwoStep", 8));
        }
    }
}
