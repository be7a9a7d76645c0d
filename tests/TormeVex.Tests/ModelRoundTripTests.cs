/*
 * Checks that values the programs pass between them come back unchanged: client and promotion
 * data, nomenclature results, quote copies, a line's bills of materials, history snapshots,
 * contacts, test codes, ship date messages, discount output, report values and filter rule sets.
 * Most tests write with GetSerialization or GetBinarySerialization and read into a new, empty
 * object. A field missing from either the writer or the reader therefore shows up as a failed
 * check.
 */
using System;
using System.Collections.Generic;
using TormeVex.CentralizedProductFiltering;
using Xunit;

namespace TormeVex.Tests
{
    /// <summary>Values the callers hand across as text and read back on the other side.</summary>
    public class ModelRoundTripTests
    {
        private static readonly Guid Id1 = new Guid("11111111-1111-1111-1111-111111111111");

        [Fact]
        public void ConfiguratorInfo_CarriesTheClientAndPromotionsToTheConfigurator()
        {
            var client = new ClientInfo { ClientID = Id1, ClientName = "Harbor Homes", TaxID = "T-9", Groupings = new ClientGroupingList { new ClientGrouping { ClientGroupingID = Id1, IntegrationID = "WEST" } } };
            var loaded = new ConfiguratorInfoByPKVendor();
            var promotions = new PromotionList { new Promotion { ID = 8, Name = "Spring" } };
            var applied = new AppliedPromotionList { new AppliedPromotion { PromotionID = 8, AppliedUnitCount = 3 } };
            // The second constructor argument is null here. The client with its one grouping, the
            // promotion and the applied promotion must all come back.
            loaded.LoadSerialization(new ConfiguratorInfoByPKVendor(client, null, promotions, applied).GetSerialization());

            Assert.Equal(Id1, loaded.ClientInfo.ClientID);
            Assert.Equal("Harbor Homes", loaded.ClientInfo.ClientName);
            Assert.Equal("T-9", loaded.ClientInfo.TaxID);
            Assert.Equal("WEST", Assert.Single(loaded.ClientInfo.Groupings).IntegrationID);
            Assert.Equal("Spring", Assert.Single(loaded.Promotions).Name);
            Assert.Equal(3, Assert.Single(loaded.AppliedPromotions).AppliedUnitCount);
        }

        [Fact]
        public void LineParameters_BringTheNomenclatureTestResultsBackFromTheConfigurator()
        {
            // Each list gets one entry through a collection initializer, which adds to the list
            // the results object already holds.
            var results = new NomenclaturePKTestResultData { Questions = { "Color" }, NomenclatureAnswers = { "White" }, NomenclatureAnswerVersion = { "3" } };
            var loaded = new ConfiguratorLineItemMasterParams();
            loaded.LoadSerialization(new ConfiguratorLineItemMasterParams { NomenclatureTestResults = results }.GetSerialization());

            Assert.Equal("White", Assert.Single(loaded.NomenclatureTestResults.NomenclatureAnswers));
        }

        [Fact]
        public void QuoteCopy_KeepsItsAmountsExactly()
        {
            // Neither 0.1 + 0.2 nor 1/3 has a short decimal form, so the exact equality checks
            // confirm the copy keeps every bit.
            var quote = new TormeVex.Quotation.clsQuotation { TotalCustomerPrice = 0.1 + 0.2, MarginPctPreference = 1f / 3f };
            var copy = quote.SmartClone(true, true);

            Assert.Equal(quote.TotalCustomerPrice, copy.TotalCustomerPrice);
            Assert.Equal(quote.MarginPctPreference, copy.MarginPctPreference);
        }

        [Fact]
        public void LineBom_TheBomsOfItsLineItemsReadBackAsTheirAssemblies()
        {
            // ZALDETIA.CallOldParadigm's GenerateBOM writes a line's BOM with GetMultiLevelBomXml; GarvaFen's BOM cost export and
            // WeltaRia.PKTestHarness's BOM viewer read it with GetMultilevelBillOfMaterialsForLine. Each line item's BOMXML
            // is its LineItemBOM (Value = the line item's ID), as the server stores it.
            var line = new TormeVex.Quotation.clsLineItemMaster();
            // The BOM holds one common group with a Frame assembly, and one window with a Sash
            // assembly whose value is 2.
            line.LineItems.Add(new TormeVex.Quotation.clsLineItem { LineItemID = Id1, BOMXML = "<LineItemBOM Value=\"" + Id1 + "\" Multi=\"True\">"
                + "<CommonBOMS><BOMGroup><multilevelbom><name>Frame</name></multilevelbom></BOMGroup></CommonBOMS>"
                + "<Windows><Window><BOMS><BOM><multilevelbom><name>Sash</name><value>2</value></multilevelbom></BOM></BOMS></Window></Windows></LineItemBOM>" });

            List<MultilevelBomWrapper> boms = MultilevelBom.GetMultilevelBillOfMaterialsForLine(TormeVex.ConfiguratorAndEditor.ConfiguratorUtilities.GetMultiLevelBomXml(line));

            // One line item gives one wrapper, and it carries the line item's ID as text.
            MultilevelBomWrapper item = Assert.Single(boms);
            Assert.Equal(Id1.ToString(), item.LineItemID);
            Assert.Equal("Frame", ((MultilevelBom)Assert.Single(item.CommonAssemblies)).Name);
            // WindowAssemblies is a list of windows, each of them a list of assemblies, hence the
            // nested Single.
            Assert.Equal(2, ((MultilevelBom)Assert.Single(Assert.Single(item.WindowAssemblies))).Value);
        }

        [Fact]
        public void HistorySnapshot_ReadBackKeysEachFieldByItsBackendName()
        {
            // ZALDETIA.RemoteDataAccessSQL compares the snapshot stored at check-out, read back from its XML, with a new one,
            // finding each old field by the new field's backend name (a quote note by its field, a
            // discount by its ID, the room by "Comment").
            var history = new QuoteHistory();
            // As the reads below show, the group is keyed by its second argument, and the entry by
            // its middle argument, which becomes BackendName.
            history.History.CreateGroup("Notes", "QuoteNotes").HistoryEntries.AddEntry("Customer Notes", "note1", "Call first");
            var loaded = new QuoteHistory();
            loaded.LoadSerialization(history.GetSerialization());

            HistoryData note = loaded.History["QuoteNotes"].HistoryEntries["note1"];
            Assert.Equal(("note1", "Customer Notes", "Call first"), (note.BackendName, note.DisplayName, note.Data));
        }

        [Fact]
        public void QuoteContact_ReadsBackWhatItWrote()
        {
            // A float, a bool, a string, an int and a per-brand dictionary entry are set so that
            // each kind of field is checked after reading back.
            var contact = new ClientsStruct { ClientID = Id1, ShipName = "Lee", ShipDiscount = 2.5f, BillingSameAsShipping = true, JobAddress = "1 Dock Rd", CustAccountID = 7 };
            contact.ShipBrandDiscounts["Acme"] = 4f;
            var loaded = new ClientsStruct();
            loaded.LoadSerialization(contact.GetSerialization());

            Assert.Equal(Id1, loaded.ClientID);
            Assert.Equal("Lee", loaded.ShipName);
            Assert.Equal(2.5f, loaded.ShipDiscount);
            Assert.True(loaded.BillingSameAsShipping);
            Assert.Equal("1 Dock Rd", loaded.JobAddress);
            Assert.Equal(7, loaded.CustAccountID);
            Assert.Equal(4f, loaded.ShipBrandDiscounts["Acme"]);
        }

        [Fact]
        public void ABTestCodes_CrossToTheConfiguratorAndBack()
        {
            var codes = new ABTestCodeCollection();
            codes.AddTestCode("NEWGRID", "SHOW", (ABTestGroup)2, ABTestGroupReason.Copied);
            var merged = new ABTestCodeCollection();
            // Merge reads the binary form and adds its codes to this empty collection, so exactly
            // one code results.
            merged.Merge(codes.GetBinarySerialization());

            ABTestCode code = Assert.Single(merged);
            Assert.Equal("SHOW", code.ActionCode);
            Assert.Equal((ABTestGroup)2, code.TestGroup);
            Assert.Equal(ABTestGroupReason.Copied, code.Reason);
        }

        [Fact]
        public void ShipDateMessage_ExtendedXmlKeepsTheRowsTypeAndID()
        {
            AShipDateExclusionMessage message = ShipDateExclusionsStatic.CreateShipDateExclusionMessage((ShipDateExclusionTypes)2);
            message.ID = 5;
            // The extended form read here holds only the line item IDs. The ID set just before and
            // the type chosen by the factory must stay as they were.
            message.LoadExtendedSerialization("<AShipDateExclusionMessage><LineItemIDs><guid>" + Id1 + "</guid></LineItemIDs></AShipDateExclusionMessage>");

            Assert.Equal(5, message.ID);
            Assert.Equal((ShipDateExclusionTypes)2, message.ExclusionType);
            Assert.Equal(Id1, Assert.Single(message.LineItemIDs));
        }

        [Fact]
        public void QuoteDiscount_HistoryEntryWritesItsValues()
        {
            var xml = new System.Text.StringBuilder();
            // The writer uses XmlSettingHelper's settings, and the true argument gives the history
            // entry form. That output must contain the numeric PriceLevel attribute and the name.
            using (var writer = System.Xml.XmlWriter.Create(xml, XmlSettingHelper.GetSettings()))
                new QuoteDiscount { Name = "Spring", ID = 4, Value = 10m, PriceLevel = (QuoteDiscountPriceLevel)1 }.GetSerialization(writer, true);

            Assert.Contains("PriceLevel=\"1\"", xml.ToString());
            Assert.Contains("Spring", xml.ToString());
        }

        [Fact]
        public void LineReportValues_SavedAsBytesComeBack()
        {
            var values = new Quotation.ReportValueList { { "Width", "36" }, { "Height", "48" } };
            var loaded = new Quotation.ReportValueList();
            // Entries are added as name-value pairs and looked up by name after reading back.
            loaded.LoadBinarySerialization(values.GetBinarySerialization());

            Assert.Equal(2, loaded.Count);
            Assert.Equal("48", loaded["Height"]);
        }

        [Fact]
        public void FilterRuleSets_AsTheConfiguratorLoadsThem_IndexTheirRules()
        {
            var sets = new CentralizedProductFilterRuleSets { { 3, new CentralizedProductFilterRuleSet { new CentralizedProductFilterRule { RuleID = 42, ClientIds = new List<Guid>(), ClientGroupingIds = new List<Guid>() } } } };
            var loaded = new CentralizedProductFilterRuleSets();
            loaded.LoadSerialization(sets.GetSerialization());
            // BuildFilterRulesHashTable runs after loading and before the lookup by rule ID in
            // RulesByID.
            loaded.BuildFilterRulesHashTable();

            Assert.Equal(42, loaded.RulesByID[42].RuleID);
        }
    }
}
