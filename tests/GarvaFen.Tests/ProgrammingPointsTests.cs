using System;
using System.Collections.Generic;
using System.Data;
using System.IO;
using PrineDex;
using TormeVex;
using TormeVex.NameValue;
using TormeVex.Quotation;
using WeltaRia.ProgrammingPoints;
using WeltaRia.WebCommon;
using Xunit;
using ZALDETIA.ApplicationConfiguration;
using ZALDETIA.ApplicationObject;
using ZALDETIA.User;

namespace GarvaFen.Tests
{
    /// <summary>The rules GarvaFen's hooks apply to the data the client hands them.</summary>
    public class ProgrammingPointsTests
    {
        readonly ProgrammingPoints m_oPoints = new ProgrammingPoints();
        readonly clsApplicationObject m_oAppObject = new clsApplicationObject { User = new clsUser() };

        ValidateCompanyInfoResults Validate(string name, string integrationID2)
        {
            TwoStepCompanyDataList oCompanies = new TwoStepCompanyDataList { new TwoStepCompanyData { CompanyIntegrationID2 = "NORTH1" } };
            return m_oPoints.ValidateCompany(new ValidateCompanyInfoParams(m_oAppObject, new CompanyInfoChanges { CompanyName = name, IntegrationID2 = integrationID2 }, oCompanies));
        }

        [Fact]
        public void ACompanysSecondIntegrationIDAndNameAreCheckedBeforeTheyAreSaved()
        {
            ValidateCompanyInfoResults oResult = Validate(null, "south2");
            Assert.True(oResult.Success);
            Assert.Equal("SOUTH2", oResult.CompanyChangesResult.IntegrationID2);

            Assert.Equal(CompanyInfoInvalidReasons.Integration2IDAlreadyUsedForAnotherCompany, Validate(null, "north1").InvalidReason);
            Assert.Equal(CompanyInfoInvalidReasons.Integration2IDAlreadyUsedForAnotherCompany, Validate(null, "so-uth").InvalidReason);
            Assert.Equal(CompanyInfoInvalidReasons.IntegrationID2CannotBeDeleted, Validate(null, string.Empty).InvalidReason);
            m_oAppObject.User.Manufacturer = true;
            Assert.True(Validate(null, string.Empty).Success);

            oResult = Validate(new string('a', 51), null);
            Assert.False(oResult.Success);
            Assert.Equal("The company name needs to be 50 characters or less.", oResult.CustomErrorMessage);
            Assert.True(Validate(new string('a', 50), null).Success);
        }

        [Fact]
        public void DelayedReleaseStartsOnlyWithNoQuoteOpen()
        {
            List<clsQuotation> oOpen = new List<clsQuotation> { new clsQuotation() };
            string sMessage = MessageBoxCloser.Run(() => Assert.False(m_oPoints.BeforeCustomMenuOptionClickEvent(
                new BeforeCustomMenuOptionClickEventInfo(m_oAppObject, new CustomerCPMenuOption { Name = "Delayed Release" }, oOpen))));
            Assert.Equal("Please close any open quotes before activating the Delayed Release form.", sMessage);

            Assert.True(m_oPoints.BeforeCustomMenuOptionClickEvent(new BeforeCustomMenuOptionClickEventInfo(m_oAppObject, new CustomerCPMenuOption { Name = "Delayed Release" }, new List<clsQuotation>())));
            Assert.True(m_oPoints.BeforeCustomMenuOptionClickEvent(new BeforeCustomMenuOptionClickEventInfo(m_oAppObject, new CustomerCPMenuOption { Name = "Edit Discounts..." }, oOpen)));
        }

        [Fact]
        public void ALineIsCopiedOnlyIntoAQuoteSharingOneOfItsProductGroups()
        {
            clsQuotation oQuote = new clsQuotation { AssociatedProductGroups = new List<string> { "Windows", "Doors" } };
            clsLineItemMaster oLine = new clsLineItemMaster();
            oLine.AssociatedProductGroups.Add("Trim");
            string sMessage = MessageBoxCloser.Run(() => Assert.False(m_oPoints.BeforeCopyLIToQuote(new CopyLineItemInfo(m_oAppObject, oQuote, oLine, null, true))));
            Assert.Equal("The line you are trying to copy is incompatible with the product groups you’ve selected in the target quote.", sMessage);

            oLine.AssociatedProductGroups.Add("Doors");
            Assert.True(m_oPoints.BeforeCopyLIToQuote(new CopyLineItemInfo(m_oAppObject, oQuote, oLine, null, true)));
        }

        [Fact]
        public void ACopiedDoorLineKeepsItsStopAndReopensTheDelayedReleaseOfDoors()
        {
            clsQuotation oQuote = new clsQuotation();
            oQuote.ExtraFields[5] = ((int)(DelayedReleaseQuoteCompletedFlag.DRDoorsCompleted | DelayedReleaseQuoteCompletedFlag.DRFinishedGoodsCompleted)).ToString();
            clsLineItemMaster oLine = new clsLineItemMaster { StopType = StopTypeEnum.LineCanceled };
            clsLineItemMaster oCopy = new clsLineItemMaster();
            clsLineItem oDoor = new clsLineItem();
            oDoor.ExtraFields[10] = "DS";
            oCopy.LineItems.Add(oDoor);

            m_oPoints.AfterCopyLineItem(oQuote, oLine, oCopy, m_oAppObject);

            Assert.Equal(StopTypeEnum.LineCanceled, oCopy.StopType);
            Assert.Equal(((int)DelayedReleaseQuoteCompletedFlag.DRFinishedGoodsCompleted).ToString(), oQuote.ExtraFields[5]);
            // A second door line leaves the cleared flag cleared.
            m_oPoints.AfterCopyLineItem(oQuote, oLine, oCopy, m_oAppObject);
            Assert.Equal(((int)DelayedReleaseQuoteCompletedFlag.DRFinishedGoodsCompleted).ToString(), oQuote.ExtraFields[5]);
        }

        [Fact]
        public void OnlyASavedQuoteIsExported()
        {
            string sMessage = MessageBoxCloser.Run(() => Assert.False(m_oPoints.BeforeRunCustomIntegration(new BeforeRunCustomIntegrationData(m_oAppObject, new clsQuotation(), DirtyStatus.Dirty))));
            Assert.Equal("There are changes on current quote. Please first save quote then Export BOM.", sMessage);
            Assert.True(m_oPoints.BeforeRunCustomIntegration(new BeforeRunCustomIntegrationData(m_oAppObject, new clsQuotation(), DirtyStatus.Saved)));
        }

        /// <summary>The server database: the client's prepay status, the workflows by ID and its clock.</summary>
        private class Server : ZALDETIA.RemoteDataAccessSQL.RemoteDataAccessSQL
        {
            public bool Prepay;
            public DateTime Clock;
            public DataSet Shipping = new DataSet();
            public string JobSiteRule;
            public override bool GetPrepayStatus(Guid ClientID) { return Prepay; }
            public override DataSet GetClientShipping(Guid ClientID) { return Shipping; }
            public override string GetClientExtraField(Guid ClientID, int Field) { return Field == 17 ? JobSiteRule : "field " + Field; }
            public override ShippingBranch GetShippingBranch(Guid ID) { return null; }
            public override List<Guid> GetShippingBranchIdsForProductGroup(string productGroupName) { return new List<Guid> { new Guid(productGroupName.GetHashCode(), 0, 0, new byte[8]) }; }
            public override Workflow GetWorkflow(int workflowID) { return new Workflow { WorkflowID = workflowID }; }
            public override DateTime GetServerTime() { return Clock; }
        }

        /// <summary>A manufacturer's app object on the server, with the client's custom configuration read from its folder.</summary>
        private static clsApplicationObject Manufacturer(Server server, string customXml)
        {
            string sFolder = Path.Combine(Path.GetTempPath(), "garvafen" + Guid.NewGuid().ToString("N"));
            Directory.CreateDirectory(sFolder);
            File.WriteAllText(Path.Combine(sFolder, clsApplicationConfiguration.IPConfigFileName), "<config><CustomXML>" + customXml + "</CustomXML></config>");
            clsApplicationConfiguration oConfig = new clsApplicationConfiguration(sFolder);
            Directory.Delete(sFolder, true);
            return new clsApplicationObject { User = new clsUser { Manufacturer = true }, AppConfig = oConfig, RemoteDataAccessSQL = server };
        }

        [Fact]
        public void AnOrderedQuoteGetsTheWorkflowMappedToItsExactCombinationOfTriggers()
        {
            Server oServer = new Server { Prepay = true };
            clsApplicationObject oAppObject = Manufacturer(oServer, "<WorkflowAssociations>"
                + "<A><WorkflowID>11</WorkflowID><WorkflowType>1</WorkflowType></A><A><WorkflowID>15</WorkflowID><WorkflowType>5</WorkflowType></A></WorkflowAssociations>");
            m_oPoints.BeforeLaunchBraberen(new BeforeLaunchBraberenInfo(oAppObject));
            clsQuotation oQuote = new clsQuotation { QuotationID = Guid.NewGuid(), QuoteHeader = new clsQuoteHeader { QuoteHeaderXML = "<QuoteHeaderXML />" } };
            clsLineItemMaster oLine = new clsLineItemMaster();
            clsLineItem oItem = new clsLineItem();
            oItem.ExtraDataClass.ExtraFields.Add(new clsNameValue("DelayOrder", "1"));
            oLine.LineItems.Add(oItem);
            oQuote.AddLineItemMaster(oLine);

            // Prepay client and a delayed line: type 5, and the order's submission time is kept.
            Assert.True(m_oPoints.OrderStartWorkflow(new OrderStartWorkflowParams(oAppObject, oQuote)));
            Assert.NotEqual(string.Empty, oQuote.ExtraFields[9]);
            Assert.Equal(15, m_oPoints.FindWorkflow(new FindWorkflowParams(oAppObject, oQuote)).WorkflowTemplate.WorkflowID);

            oItem.ExtraDataClass.ExtraFields.Clear();
            Assert.True(m_oPoints.OrderStartWorkflow(new OrderStartWorkflowParams(oAppObject, oQuote)));
            Assert.Equal(11, m_oPoints.FindWorkflow(new FindWorkflowParams(oAppObject, oQuote)).WorkflowTemplate.WorkflowID);

            // A delayed line alone (type 4) has no mapping of its own; with no trigger at all the quote has no workflow.
            oServer.Prepay = false;
            oItem.ExtraDataClass.ExtraFields.Add(new clsNameValue("DelayOrder", "1"));
            Assert.True(m_oPoints.OrderStartWorkflow(new OrderStartWorkflowParams(oAppObject, oQuote)));
            Assert.False(m_oPoints.FindWorkflow(new FindWorkflowParams(oAppObject, oQuote)).Success);
            oItem.ExtraDataClass.ExtraFields.Clear();
            Assert.False(m_oPoints.OrderStartWorkflow(new OrderStartWorkflowParams(oAppObject, oQuote)));
        }

        [Fact]
        public void TheServerTimeZoneIsTheLocalOffsetPlusTheServerClocksLeadToTheNearestMinute()
        {
            Server oServer = new Server { Clock = DateTime.Now.Add(new TimeSpan(1, 2, 10)) };
            clsApplicationObject oAppObject = Manufacturer(oServer, string.Empty);

            m_oPoints.AfterLaunchBraberen(new AfterLaunchBraberenInfo(oAppObject));
            Assert.Equal(TimeSpan.FromMinutes(Math.Round((TimeZoneInfo.Local.GetUtcOffset(DateTime.Now) + new TimeSpan(1, 2, 10)).TotalMinutes)), ProgrammingPoints.ServerTimeZone.BaseUtcOffset);

            // A dealer keeps local time.
            oAppObject.User.Manufacturer = false;
            m_oPoints.AfterLaunchBraberen(new AfterLaunchBraberenInfo(oAppObject));
            Assert.Equal(TimeZoneInfo.Local, ProgrammingPoints.ServerTimeZone);
        }

        [Fact]
        public void TheBOMExportWritesOneRowAPartWithItsAssemblyAndLineTotals()
        {
            PartBom oFrame = new PartBom { PartName = "F1", ItemDescription = "Jamb 5\"", ItemNumber = "100", ItemQuantity = 4, ItemCost = 2.5f, UoM = "EA", ExtendedCost = 10 };
            PartBom oSash = new PartBom { PartName = "S1", ItemNumber = "200", ItemQuantity = 1, ItemCost = 6, UoM = "EA", ExtendedCost = 6 };
            QuoteBomCost oCost = new QuoteBomCost { QuoteNumber = "1205", LineBomList = new List<LineBom> { new LineBom {
                LineNumber = "3-2", LineDescription = "Casement", ListPrice = 900, DealerPrice = 600, CustomerPrice = 750, PKVersion = "7", BomPKVersion = "6",
                AssebmlyBomList = new List<AssebmlyBom> { new AssebmlyBom { Assembly = "Frame", PartBomList = new List<PartBom> { oFrame } }, new AssebmlyBom { Assembly = "Sash", PartBomList = new List<PartBom> { oSash } } } } } };
            string sFolder = Path.GetTempPath();
            string sFile = "garvafen" + Guid.NewGuid().ToString("N") + ".csv";

            new AlveVioExportBom().GenerateCSVDataToExport(oCost).Save(sFile, sFolder);
            string[] asRows = File.ReadAllText(Path.Combine(sFolder, sFile)).Split('\n');
            File.Delete(Path.Combine(sFolder, sFile));

            Assert.Equal(4, asRows.Length);
            Assert.StartsWith("\"Quote Number\",\"Line Number\",", asRows[0]);
            Assert.Equal("\"1205\",\"3-2\",\"Casement\",\"Frame\",\"F1\",\"Jamb 5\"\"\",\"100\",\"4\",\"2.5\",\"EA\",\"10\",\"10\",\"16\",\"900\",\"600\",\"750\",\"7\",\"6\",", asRows[1]);
            Assert.Equal("\"1205\",\"3-2\",\"Casement\",\"Sash\",\"S1\",\"\",\"200\",\"1\",\"6\",\"EA\",\"6\",\"6\",\"16\",\"900\",\"600\",\"750\",\"7\",\"6\",", asRows[2]);
            Assert.Equal(string.Empty, asRows[3]);
        }

        [Fact]
        public void AJobSiteDeliveryChargeGoesToAnotherAddressWhileTheWindowAndPartTotalIsAtMostTheBenchmark()
        {
            Server oServer = new Server { JobSiteRule = "5000|150" };
            oServer.Shipping.Tables.Add().Columns.Add("ID");
            Guid gOwnAddress = Guid.NewGuid();
            oServer.Shipping.Tables[0].Rows.Add(gOwnAddress.ToString());
            clsApplicationObject oAppObject = Manufacturer(oServer, string.Empty);
            oAppObject.DataAccess = oServer;
            clsQuotation oQuote = new clsQuotation { QuoteHeader = new clsQuoteHeader() };
            clsLineItemMaster oLine = new clsLineItemMaster();
            oLine.LineItems.Add(new clsLineItem { ConfiguratorType = ConfiguratorTypes.WindowAndDoor, DealerExtendedPrice = 3000 });
            clsLineItem oPart = new clsLineItem { ConfiguratorType = ConfiguratorTypes.Part, DealerExtendedPrice = 2000 };
            oLine.LineItems.Add(oPart);
            oLine.LineItems.Add(new clsLineItem { ConfiguratorType = ConfiguratorTypes.CustomLineItem, DealerExtendedPrice = 900 });
            oQuote.AddLineItemMaster(oLine);
            Action<Guid> ShipTo = gAddress => m_oPoints.AfterShippingAddressChange(new AfterShippingAddressChangeInfo(oAppObject, oQuote) { ShippingInfo = new QuoteShippingInfo { ClientShippingRecordID = gAddress } });

            ShipTo(Guid.NewGuid());
            Assert.Equal("Job Site Delivery", Assert.Single(oQuote.SetupCharges).Name);
            Assert.Equal(150, oQuote.SetupCharges[0].DealerPrice);
            // Above the benchmark, or back at the client's own address, the charge goes.
            oPart.DealerExtendedPrice = 2001;
            ShipTo(Guid.NewGuid());
            Assert.Empty(oQuote.SetupCharges);
            oPart.DealerExtendedPrice = 2000;
            ShipTo(Guid.NewGuid());
            ShipTo(gOwnAddress);
            Assert.Empty(oQuote.SetupCharges);
        }

        [Fact]
        public void AfterAnUpdatePKTheQuoteTakesTheGroupsSharedByTheMostLinesAndTheFirstOnesBranch()
        {
            Server oServer = new Server();
            clsApplicationObject oAppObject = Manufacturer(oServer, string.Empty);
            oAppObject.DataAccess = oServer;
            Func<string[][], List<string>> Update = lineGroups =>
            {
                clsQuotation oQuote = new clsQuotation { BaseProductGroups = new List<string> { "Doors", "Patio", "Windows" } };
                foreach (string[] asGroups in lineGroups)
                {
                    clsLineItemMaster oLine = new clsLineItemMaster { LineItemMasterID = Guid.NewGuid() };
                    oLine.AssociatedProductGroups.AddRange(asGroups);
                    oQuote.AddLineItemMaster(oLine);
                }
                m_oPoints.AfterQuoteUpdatePK(new BeforeAndAfterQuoteUpdatePKInfo(oAppObject, oQuote, false));
                Assert.Equal(oServer.GetShippingBranchIdsForProductGroup(oQuote.AssociatedProductGroups[0])[0], oQuote.ShippingBranchID);
                return oQuote.AssociatedProductGroups;
            };

            Assert.Equal(new[] { "Windows" }, Update(new[] { new[] { "Windows" }, new[] { "Windows", "Doors" } }));
            Assert.Equal(new[] { "Doors", "Windows" }, Update(new[] { new[] { "Windows", "Doors" }, new[] { "Doors", "Windows" }, new[] { "Patio" } }));
            // Equal counts over other lines: the groups whose lines are the same as another's.
            Assert.Equal(new[] { "Patio", "Windows" }, Update(new[] { new[] { "Windows", "Patio" }, new[] { "Windows", "Patio", "Doors" }, new[] { "Doors" } }));
            // Equal counts over lines no other group shares: the first of the base groups.
            Assert.Equal(new[] { "Doors" }, Update(new[] { new[] { "Windows" }, new[] { "Doors" } }));
        }

        [Fact]
        public void AQuoteSavedWithoutAHeaderOpens()
        {
            Server oServer = new Server();
            clsApplicationObject oAppObject = Manufacturer(oServer, string.Empty);
            oAppObject.DataAccess = oServer;
            // The client opens a quote so: a quote of the user, into which the local data access's LoadQuote reads the saved one.
            clsQuotation oQuote = new clsQuotation(new PersonalInfoTag());
            oQuote.LoadSerialization(new clsQuotation { QuotationID = Guid.NewGuid() }.GetSerialization());

            Assert.True(m_oPoints.AfterQuoteOpen(oQuote, oAppObject));
        }

        private const string CustomHeader = "<QuoteHeaderXML><QuoteHeaderData><QuoteHeader><customcontrol><CustomQuoteHeader>{0}</CustomQuoteHeader></customcontrol></QuoteHeader></QuoteHeaderData></QuoteHeaderXML>";

        [Fact]
        public void AnOrderedQuoteCarriesItsHeadersDeliveryZoneInExtraField9()
        {
            clsApplicationObject oAppObject = Manufacturer(new Server(), string.Empty);
            clsQuotation oQuote = new clsQuotation { QuoteHeader = new clsQuoteHeader { QuoteHeaderXML = string.Format(CustomHeader, "<DeliveryZone>North</DeliveryZone>") } };

            Assert.True(m_oPoints.BeforeQuoteOrder(new BeforeQuoteOrderParameters(oAppObject, oQuote)));
            Assert.Equal("North", oQuote.ExtraFields[8]);
            oQuote.QuoteHeader.QuoteHeaderXML = string.Format(CustomHeader, string.Empty);
            m_oPoints.BeforeQuoteOrder(new BeforeQuoteOrderParameters(oAppObject, oQuote));
            Assert.Equal(string.Empty, oQuote.ExtraFields[8]);
        }

        [Fact]
        public void ASavedQuoteCarriesTheClientsField5AndItsHeadersValidShipDate()
        {
            Server oServer = new Server();
            clsApplicationObject oAppObject = Manufacturer(oServer, string.Empty);
            oAppObject.DataAccess = oServer;
            oAppObject.User.SecurityXML = "<Security><CALRILIN_LeadTime Value=\"1\" /></Security>";
            clsQuotation oQuote = new clsQuotation { AssociatedProductGroups = new List<string> { "Windows" }, QuoteHeader = new clsQuoteHeader { QuoteHeaderXML = string.Format(CustomHeader, "<EstimatedShipDate>01/14/2026 00:00:00</EstimatedShipDate>") } };
            oQuote.ShippingBranchID = oServer.GetShippingBranchIdsForProductGroup("Windows")[0];

            Assert.True(m_oPoints.BeforeQuoteSave(new BeforeQuoteSaveParameter(oAppObject, oQuote)));
            Assert.Equal("field 5", oQuote.ExtraFields[2]);
            Assert.Equal("01/14/2026 00:00:00", oQuote.ExtraFields[7]);
            oQuote.QuoteHeader.QuoteHeaderXML = string.Format(CustomHeader, "<EstimatedShipDate>none</EstimatedShipDate>");
            m_oPoints.BeforeQuoteSave(new BeforeQuoteSaveParameter(oAppObject, oQuote));
            Assert.Equal(string.Empty, oQuote.ExtraFields[7]);
        }
    }
}
