/*
 * Tests the parameter objects and static helpers that CallConfigurator uses to hand a quote's data
 * to a configurator and to take the configurator's results back. The ship-to test checks the
 * precedence between three possible sources by clearing or overriding them one at a time and
 * calling the same method after each change. The promotion test builds a quote with lines of two
 * brands, passes it through SetupConfiguratorClientInfo, and then reads the configurator's private
 * promotion list by reflection. The last two tests check that new-line and edit requests copy
 * their fields onto a ConfiguratorLineItemMasterParams and take the built lines back from it. Each
 * test builds its own objects, so no test shares state with another.
 */
using System;

using TormeVex;
using TormeVex.Quotation;
using Xunit;

namespace ZALDETIA.CallOldParadigm.Tests
{
    public class CallConfiguratorParamsTests
    {
        [Fact]
        public void TheConfiguratorsShipToIsTheQuotesChangedOneElseItsClientRecordElseItsHeadersUnlessModified()
        {
            // Three distinct IDs, so that each assertion below shows which of the three sources
            // the method returned.
            Guid changed = Guid.NewGuid(), record = Guid.NewGuid(), header = Guid.NewGuid();
            // The {0} placeholder is filled with "false" or "true" to set the header's
            // modifyaddress flag, and the header's shipid is the third candidate ID.
            string headerXml = "<QuoteHeaderXML><Shipping><modifyaddress Value=\"{0}\" /><ShippingAddress><shipid Value=\"" + header + "\" /></ShippingAddress></Shipping></QuoteHeaderXML>";
            clsQuotation quote = new clsQuotation { QuoteHeader = new clsQuoteHeader { QuoteHeaderXML = string.Format(headerXml, "false") },
                quoteShippingInfo = new QuoteShippingInfo { ClientChangeShippingID = changed, ClientShippingRecordID = record } };

            // When a changed ship-to ID is set, it is returned ahead of both the client record and
            // the header.
            Assert.Equal(changed, CallConfigurator.GetQuoteClientShippingID(quote));
            // Setting the changed ID to Guid.Empty counts as "not set", so the next call falls
            // back to the client record.
            quote.quoteShippingInfo.ClientChangeShippingID = Guid.Empty;
            Assert.Equal(record, CallConfigurator.GetQuoteClientShippingID(quote));
            // An overridden address is no client record: the header's ship-to, unless its address was modified.
            quote.quoteShippingInfo.AddressOverride = true;
            // With AddressOverride on and modifyaddress false, the result is the shipid read from
            // the header XML.
            Assert.Equal(header, CallConfigurator.GetQuoteClientShippingID(quote));
            // The header is rebuilt with modifyaddress true, which leaves no candidate, so
            // Guid.Empty is expected.
            quote.QuoteHeader.QuoteHeaderXML = string.Format(headerXml, "true");
            Assert.Equal(Guid.Empty, CallConfigurator.GetQuoteClientShippingID(quote));
        }

        /// <summary>CallConfigurator hands the configurator the promotions the quote's other lines use under their brand's PK vendor, the base pricing's under String.Empty.</summary>
        [Fact]
        public void TheConfiguratorCountsThePromotionsOfTheOtherLinesOfItsOwnPricing()
        {
            clsQuotation quote = new clsQuotation();
            // Builds two lines, one for brand 1 and one for brand 2, and each has one unit that
            // applies promotion 5.
            foreach (int brandID in new[] { 1, 2 })
            {
                clsLineItemMaster line = new clsLineItemMaster { BrandID = brandID };
                line.LineItems.Add(new clsLineItem { AppliedPromotions = new AppliedPromotionList { new AppliedPromotion { PromotionID = 5 } } });
                quote.LineItemMasters.Add(line);
            }
            // Brand 1 has no PKVendorBackendName, so it falls under the base pricing; brand 2
            // names a vendor.
            TormeVex.Brands.CPBrandList brands = new TormeVex.Brands.CPBrandList { new TormeVex.Brands.CPBrand { BrandID = 1 }, new TormeVex.Brands.CPBrand { BrandID = 2, PKVendorBackendName = "ACME" } };
            ClientInformationPassedToConfigurator clientInfo = new ClientInformationPassedToConfigurator();
            WeltaRia.WindowAndDoorConfigurator configurator = new WeltaRia.WindowAndDoorConfigurator();

            // Most arguments are null, empty or false; the ones this test depends on are the
            // quote, the promotion information built from the two brands, and the configurator
            // that receives the result.
            CallConfigurator.SetupConfiguratorClientInfo(ref clientInfo, Guid.Empty, Guid.Empty, false, null, null, null, null, quote,
                quote.BuildTotalPromotionInformationForConfigurator(brands, Guid.Empty), DateTime.Today, null, null, configurator, false);

            // The vendor brand's line prices with its vendor's promotions, not the base pricing's.
            AppliedPromotionList applied = (AppliedPromotionList)typeof(WeltaRia.WindowAndDoorConfigurator)
                .GetField("m_AppliedPromotions", System.Reflection.BindingFlags.NonPublic | System.Reflection.BindingFlags.Instance).GetValue(configurator);
            // The field read by reflection must have been set, and Assert.Single requires exactly
            // one entry, even though the two lines each carry promotion 5.
            Assert.NotNull(applied);
            Assert.Single(applied);
        }

        [Fact]
        public void NewLineRequestReachesTheConfiguratorAndTakesItsLinesBack()
        {
            // Only QuickCode and WindowSetID are set on the request, so any other value the
            // configurator side shows comes from the sync or from defaults.
            CallConfiguratorNewParams request = new CallConfiguratorNewParams { QuickCode = "DH3050", WindowSetID = 12 };
            ConfiguratorLineItemMasterParams configurator = new ConfiguratorLineItemMasterParams();

            request.SyncToLineItemMasterParams(configurator);

            Assert.Equal("DH3050", configurator.QuickCode);
            Assert.Equal(12, configurator.WindowSetID);
            // The test never sets AssessmentNomenclatureID, yet the configurator side reads -1
            // after the sync.
            Assert.Equal(-1, configurator.AssessmentNomenclatureID);

            // Stands in for the two lines the configurator would build, and the first one is also
            // marked as the current line.
            LineItemMasterList built = new LineItemMasterList { new clsLineItemMaster(), new clsLineItemMaster() };
            configurator.LineItemMasterList = built;
            configurator.LineItemMaster = built[0];
            request.SyncFromLineItemMasterParams(configurator);

            // Assert.Same requires the very same list and line objects on the request, not copies
            // of them.
            Assert.Same(built, request.LineItemMasterList);
            Assert.Same(built[0], request.LineItemMaster);
        }

        [Fact]
        public void EditRequestSendsTheSelectedSectionAndTakesExtraLinesAsAdditionalLines()
        {
            Guid section = Guid.NewGuid();
            // An edit request carries a read-only flag and the selected section, and the
            // configurator side must receive all three values.
            CallConfiguratorEditParams request = new CallConfiguratorEditParams { ReadOnly = true, SelectedSectionID = section, SelectedSectionName = "Left" };
            ConfiguratorLineItemMasterParams configurator = new ConfiguratorLineItemMasterParams();

            request.SyncToLineItemMasterParams(configurator);

            Assert.True(configurator.ReadOnly);
            Assert.Equal(section, configurator.SelectedSectionID);
            Assert.Equal("Left", configurator.SelectedSectionName);

            // In an edit, any list the configurator returns holds lines beyond the edited one.
            LineItemMasterList extra = new LineItemMasterList { new clsLineItemMaster() };
            configurator.LineItemMasterList = extra;
            request.SyncFromLineItemMasterParams(configurator);

            // The edit request exposes the configurator's list as AdditionalLines, and it must be
            // the same instance.
            Assert.Same(extra, request.AdditionalLines);
        }
    }
}
